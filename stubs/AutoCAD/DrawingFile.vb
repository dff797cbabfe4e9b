' Stand-in for AutoCAD's drawing reader: reads what the AutoCAD stand-in shows of a drawing file.
Imports System.Globalization
Imports System.IO

Namespace Autodesk.AutoCAD.Interop

	''' <summary>
	''' The binary DWG format can't be read here. A drawing kept as ASCII DXF text (whatever its extension) gives
	''' its layouts with their page media and device, the entities of each layout and the header's limits. Any
	''' other file opens as an empty drawing: model space only, nothing drawn.
	''' </summary>
	Friend Class DrawingFile

		Friend Class LayoutRecord
			Friend Name As String
			Friend TabOrder As Integer
			Friend MediaName As String
			Friend ConfigName As String
		End Class

		Friend Class EntityRecord
			Friend Type As String
			''' <summary>Layout named by the entity (group 410); Nothing when only the paper-space flag tells.</summary>
			Friend Layout As String
			Friend PaperSpace As Boolean
			Friend BlockName As String
			Friend XScale As Double = 1
			Friend ReadOnly Points As New List(Of Double())
		End Class

		Friend ReadOnly Layouts As New List(Of LayoutRecord)
		Friend ReadOnly Entities As New List(Of EntityRecord)
		''' <summary>Point variables of the header ($LIMMIN, $PLIMMAX, …) by name without the "$".</summary>
		Friend ReadOnly Header As New Dictionary(Of String, Double())(StringComparer.OrdinalIgnoreCase)
		''' <summary>1 when the drawing was saved in model space.</summary>
		Friend TileMode As Integer = 1

		Friend Sub New(fullName As String)
			Dim lines = File.ReadAllLines(fullName)
			' A DXF file is pairs of lines, a group code and a value, and opens with a section.
			Dim first = Enumerable.Range(0, lines.Length \ 2).Select(Function(i) lines(2 * i).Trim()).FirstOrDefault(Function(c) c <> "999")
			If first <> "0" OrElse Not lines.Any(Function(l) l.Trim() = "SECTION") Then Return

			Dim section As String = Nothing
			Dim sectionStart = False
			Dim headerName As String = Nothing
			Dim entity As EntityRecord = Nothing
			Dim layout As LayoutRecord = Nothing
			Dim inLayoutPart = False
			For i = 0 To lines.Length - 2 Step 2
				Dim code As Integer
				If Not Integer.TryParse(lines(i).Trim(), code) Then Exit For
				Dim value = lines(i + 1).Trim()

				If code = 0 Then
					entity = Nothing
					layout = Nothing
					If value = "ENDSEC" Then
						section = Nothing
					ElseIf value = "SECTION" Then
						sectionStart = True
					ElseIf section = "ENTITIES" Then
						entity = New EntityRecord With {.Type = value}
						Entities.Add(entity)
					ElseIf section = "OBJECTS" AndAlso value = "LAYOUT" Then
						layout = New LayoutRecord
						inLayoutPart = False
						Layouts.Add(layout)
					End If
					Continue For
				End If

				If sectionStart Then
					section = value
					sectionStart = False
				ElseIf section = "HEADER" Then
					If code = 9 Then
						headerName = value.TrimStart("$"c)
					ElseIf code = 70 AndAlso headerName = "TILEMODE" Then
						TileMode = CInt(value)
					ElseIf code >= 10 AndAlso code <= 30 AndAlso code Mod 10 = 0 Then
						If Not Header.ContainsKey(headerName) Then Header(headerName) = New Double(2) {}
						Header(headerName)(code \ 10 - 1) = ToNumber(value)
					End If
				ElseIf entity IsNot Nothing Then
					Select Case code
						Case 410 : entity.Layout = value
						Case 67 : entity.PaperSpace = (value = "1")
						Case 2 : entity.BlockName = value
						Case 41 : entity.XScale = ToNumber(value)
						Case 10 To 18 : entity.Points.Add({ToNumber(value), 0, 0})
						Case 20 To 28 : If entity.Points.Count > 0 Then entity.Points.Last()(1) = ToNumber(value)
						Case 30 To 38 : If entity.Points.Count > 0 Then entity.Points.Last()(2) = ToNumber(value)
					End Select
				ElseIf layout IsNot Nothing Then
					' A layout object holds its page setup first and its own part (subclass AcDbLayout) after it;
					' both use group 1 for a name.
					Select Case code
						Case 100 : inLayoutPart = (value = "AcDbLayout")
						Case 1 : If inLayoutPart Then layout.Name = value
						Case 2 : If Not inLayoutPart Then layout.ConfigName = value
						Case 4 : If Not inLayoutPart Then layout.MediaName = value
						Case 71 : If inLayoutPart Then layout.TabOrder = CInt(value)
					End Select
				End If
			Next
			Layouts.RemoveAll(Function(l) String.IsNullOrEmpty(l.Name))
		End Sub

		Private Shared Function ToNumber(value As String) As Double
			Return Double.Parse(value, CultureInfo.InvariantCulture)
		End Function

	End Class

End Namespace
