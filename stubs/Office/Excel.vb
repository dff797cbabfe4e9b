' Stand-in for Excel's interop (Microsoft.Office.Interop.Excel): the application, its workbooks and their sheets.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

	Public Enum XlFixedFormatType
		xlTypePDF
	End Enum

	Public Enum XlFixedFormatQuality
		xlQualityStandard
	End Enum

	''' <summary>
	''' The running Excel. There is no COM here: Visual Basic's CreateObject("Excel.Application") finds this class by
	''' its ProgId.
	''' </summary>
	<ProgId("Excel.Application")>
	Public Class Application

		Public Property Visible As Boolean
		Public ReadOnly Property Workbooks As New Workbooks

		''' <summary>
		''' Ends Excel; workbooks still open are closed without saving.
		''' </summary>
		Public Sub Quit()
			Workbooks.CloseAll()
		End Sub

	End Class

	Public Class Workbooks

		Private ReadOnly _open As New List(Of Workbook)

		Friend Sub New()
		End Sub

		Public Function Open(fileName As String) As Workbook
			Dim workbook As New Workbook(Me, New OfficeFile(fileName))
			_open.Add(workbook)
			Return workbook
		End Function

		Friend Sub Remove(workbook As Workbook)
			_open.Remove(workbook)
		End Sub

		Friend Sub CloseAll()
			_open.Clear()
		End Sub

	End Class

	''' <summary>
	''' A workbook opened from a file. An .xlsx gives its sheets in order with their cells and the sheet it was saved
	''' on; any other file (e.g. a text table) is one sheet named after the file, as Excel names it.
	''' </summary>
	Public Class Workbook

		Private ReadOnly _workbooks As Workbooks
		Private ReadOnly _file As OfficeFile
		Private _selected As List(Of Worksheet)

		Friend Sub New(workbooks As Workbooks, file As OfficeFile)
			_workbooks = workbooks
			_file = file
			Dim mainPartName = file.MainPartName()
			Dim main = file.Part(mainPartName)?.Root
			Dim worksheets As New List(Of Worksheet)
			If main Is Nothing Then
				worksheets.Add(New Worksheet(Me, Path.GetFileNameWithoutExtension(file.Name), Nothing, Nothing))
			Else
				Dim strings = StringsOf(file, mainPartName)
				For Each sheet In main.Descendants().Where(Function(e) e.Name.LocalName = "sheet")
					Dim part = file.Part(file.RelatedPartName(mainPartName, OfficeFile.RelationshipId(sheet)))
					worksheets.Add(New Worksheet(Me, OfficeFile.Attribute(sheet, "name"), part, strings))
				Next
			End If
			Sheets = New Sheets(Me, worksheets)
			Dim activeTab = OfficeFile.Attribute(main?.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "workbookView"), "activeTab")
			Dim active = If(activeTab Is Nothing, 0, Math.Min(CInt(activeTab), worksheets.Count - 1))
			_selected = New List(Of Worksheet) From {worksheets(active)}
		End Sub

		''' <summary>
		''' The workbook's shared strings, which cells of type "s" point at by index.
		''' </summary>
		Private Shared Function StringsOf(file As OfficeFile, mainPartName As String) As List(Of String)
			Dim part = file.Part(file.RelatedPartName(mainPartName, Function(r) If(r.Attribute("Type")?.Value, "").EndsWith("/sharedStrings")))
			If part Is Nothing Then Return New List(Of String)
			Return part.Root.Elements().Select(Function(si) String.Concat(si.Descendants().Where(Function(e) e.Name.LocalName = "t").Select(Function(t) t.Value))).ToList()
		End Function

		Public ReadOnly Property Sheets As Sheets

		''' <summary>
		''' The first of the selected sheets.
		''' </summary>
		Public ReadOnly Property ActiveSheet As Object
			Get
				Return _selected(0)
			End Get
		End Property

		Friend ReadOnly Property SelectedSheets As List(Of Worksheet)
			Get
				Return _selected
			End Get
		End Property

		Friend Sub SelectSheets(worksheets As IEnumerable(Of Worksheet))
			_selected = worksheets.ToList()
		End Sub

		Public Sub Save()
			_file.Save()
		End Sub

		Public Sub Close(saveChanges As Boolean)
			If saveChanges Then Save()
			_workbooks.Remove(Me)
		End Sub

		''' <summary>
		''' Exports every sheet of the workbook. Leaving out from or to (also by Type.Missing in a late-bound call)
		''' exports from the first or to the last page.
		''' </summary>
		Public Sub ExportAsFixedFormat(type As XlFixedFormatType, fileName As String, quality As XlFixedFormatQuality, includeDocProperties As Boolean,
									   ignorePrintAreas As Boolean, Optional from As Object = Nothing, Optional [to] As Object = Nothing,
									   Optional openAfterPublish As Boolean = False)
			Export(Sheets, type, fileName, quality, openAfterPublish, includeDocProperties, from, [to], ignorePrintAreas)
		End Sub

		''' <summary>
		''' Writes a one-page PDF naming the workbook, the options and each exported sheet with its cells.
		''' </summary>
		Friend Sub Export(worksheets As IEnumerable(Of Worksheet), type As XlFixedFormatType, fileName As String, quality As XlFixedFormatQuality, openAfterPublish As Boolean,
						  includeDocProperties As Boolean, from As Object, [to] As Object, ignorePrintAreas As Boolean)
			Dim lines As New List(Of String) From {
				"Source: " & _file.FullName,
				String.Format("Options: {0}, {1}, pages {2} to {3}, document properties {4}, print areas ignored {5}",
							  type, quality, If(TypeOf from Is Integer, from, "first"), If(TypeOf [to] Is Integer, [to], "last"), includeDocProperties, ignorePrintAreas)
			}
			For Each sheet In worksheets
				lines.Add("Sheet " & sheet.Name)
				lines.AddRange(sheet.Cells.Select(Function(cell) "  " & cell))
			Next
			OfficeFile.WritePdf(fileName, "Excel workbook " & _file.Name & " exported by the Excel stand-in", lines)
		End Sub

	End Class

	''' <summary>
	''' Sheets of a workbook, all of them or a group picked by names.
	''' </summary>
	Public Class Sheets
		Implements IEnumerable(Of Worksheet)

		Private ReadOnly _workbook As Workbook
		Private ReadOnly _worksheets As List(Of Worksheet)

		Friend Sub New(workbook As Workbook, worksheets As IEnumerable(Of Worksheet))
			_workbook = workbook
			_worksheets = worksheets.ToList()
		End Sub

		''' <summary>
		''' A sheet by name or by number (from 1), or, for an array of names or numbers, the group of those sheets.
		''' A sheet that isn't there fails.
		''' </summary>
		Default Public ReadOnly Property Item(index As Object) As Object
			Get
				If TypeOf index Is Array Then
					Return New Sheets(_workbook, CType(index, Array).Cast(Of Object)().Select(Function(i) CType(Item(i), Worksheet)))
				End If
				Dim found = If(TypeOf index Is String,
							   _worksheets.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(index), StringComparison.OrdinalIgnoreCase)),
							   _worksheets.ElementAtOrDefault(CInt(index) - 1))
				If found Is Nothing Then Throw New ArgumentException("No sheet " & CStr(index) & " in the workbook.", NameOf(index))
				Return found
			End Get
		End Property

		''' <summary>
		''' Selects the sheets; the first becomes the active sheet.
		''' </summary>
		Public Sub [Select]()
			_workbook.SelectSheets(_worksheets)
		End Sub

		Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
			Return _worksheets.GetEnumerator()
		End Function

		Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

	Public Class Worksheet

		Private ReadOnly _workbook As Workbook
		Private ReadOnly _part As XDocument
		Private ReadOnly _strings As List(Of String)

		Friend Sub New(workbook As Workbook, name As String, part As XDocument, strings As List(Of String))
			_workbook = workbook
			Me.Name = name
			_part = part
			_strings = strings
		End Sub

		Public ReadOnly Property Name As String

		''' <summary>
		''' The filled cells as "A1: value".
		''' </summary>
		Friend ReadOnly Property Cells As IEnumerable(Of String)
			Get
				If _part Is Nothing Then Return Enumerable.Empty(Of String)()
				Return _part.Descendants().Where(Function(e) e.Name.LocalName = "c").Select(Function(c) CellText(c)).Where(Function(text) text IsNot Nothing).ToList()
			End Get
		End Property

		Private Function CellText(cell As XElement) As String
			Dim value = cell.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "v")?.Value
			Select Case OfficeFile.Attribute(cell, "t")
				Case "s"
					If value IsNot Nothing Then value = _strings.ElementAtOrDefault(CInt(value))
				Case "inlineStr"
					value = String.Concat(cell.Descendants().Where(Function(e) e.Name.LocalName = "t").Select(Function(t) t.Value))
			End Select
			Return If(String.IsNullOrEmpty(value), Nothing, OfficeFile.Attribute(cell, "r") & ": " & value)
		End Function

		''' <summary>
		''' Exports the selected sheets when this sheet is one of them, otherwise this sheet alone.
		''' </summary>
		Public Sub ExportAsFixedFormat(type As XlFixedFormatType, fileName As String, quality As XlFixedFormatQuality, includeDocProperties As Boolean,
									   ignorePrintAreas As Boolean, Optional from As Object = Nothing, Optional [to] As Object = Nothing,
									   Optional openAfterPublish As Boolean = False)
			Dim worksheets = If(_workbook.SelectedSheets.Contains(Me), _workbook.SelectedSheets, New List(Of Worksheet) From {Me})
			_workbook.Export(worksheets, type, fileName, quality, openAfterPublish, includeDocProperties, from, [to], ignorePrintAreas)
		End Sub

	End Class

End Namespace
