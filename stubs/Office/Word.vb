' Stand-in for Word's interop (Microsoft.Office.Interop.Word): the application, its documents, their sections and fields.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Word

	Public Enum WdExportFormat
		wdExportFormatPDF
	End Enum

	Public Enum WdExportOptimizeFor
		wdExportOptimizeForPrint
	End Enum

	Public Enum WdExportRange
		wdExportAllDocument
		wdExportFromTo
	End Enum

	Public Enum WdExportItem
		wdExportDocumentWithMarkup
	End Enum

	Public Enum WdExportCreateBookmarks
		wdExportCreateWordBookmarks
	End Enum

	''' <summary>
	''' The running Word. There is no COM here: Visual Basic's CreateObject("Word.Application") finds this class by
	''' its ProgId.
	''' </summary>
	<ProgId("Word.Application")>
	Public Class Application

		Public Property Visible As Boolean
		Public ReadOnly Property Documents As New Documents

		''' <summary>
		''' Ends Word; documents still open are closed without saving.
		''' </summary>
		Public Sub Quit(ParamArray options() As Object)
			Documents.CloseAll()
		End Sub

	End Class

	Public Class Documents

		Private ReadOnly _open As New List(Of Document)

		Friend Sub New()
		End Sub

		Public Function Open(fileName As String) As Document
			Dim document As New Document(Me, New OfficeFile(fileName))
			_open.Add(document)
			Return document
		End Function

		Friend Sub Remove(document As Document)
			_open.Remove(document)
		End Sub

		Friend Sub CloseAll()
			_open.Clear()
		End Sub

	End Class

	''' <summary>
	''' A document opened from a file. A .docx gives its sections with their headers and footers, its fields and
	''' its text; any other file gives one empty section.
	''' </summary>
	Public Class Document

		Private ReadOnly _documents As Documents
		Private ReadOnly _file As OfficeFile
		Private ReadOnly _mainPartName As String
		Private ReadOnly _sections As New List(Of Section)

		Friend Sub New(documents As Documents, file As OfficeFile)
			_documents = documents
			_file = file
			_mainPartName = file.MainPartName()
			' A section ends with the paragraph holding its properties; the body's own properties end the last one.
			Dim body = file.Part(_mainPartName)?.Root.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "body")
			Dim content As New List(Of XElement)
			For Each element In If(body?.Elements(), Enumerable.Empty(Of XElement)())
				Dim properties = If(element.Name.LocalName = "sectPr", element,
									element.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "pPr")?.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "sectPr"))
				If element.Name.LocalName <> "sectPr" Then content.Add(element)
				If properties IsNot Nothing Then
					_sections.Add(NewSection(content, properties))
					content = New List(Of XElement)
				End If
			Next
			If content.Count > 0 OrElse _sections.Count = 0 Then _sections.Add(NewSection(content, Nothing))
		End Sub

		Private Function NewSection(content As List(Of XElement), properties As XElement) As Section
			Return New Section(HeadersFooters(properties, "headerReference"), New Range(Me, content), HeadersFooters(properties, "footerReference"))
		End Function

		Private Function HeadersFooters(properties As XElement, kind As String) As List(Of HeaderFooter)
			If properties Is Nothing Then Return New List(Of HeaderFooter)
			Return properties.Elements().Where(Function(e) e.Name.LocalName = kind).
				Select(Function(reference) _file.Part(_file.RelatedPartName(_mainPartName, OfficeFile.RelationshipId(reference)))).
				Where(Function(part) part IsNot Nothing).
				Select(Function(part) New HeaderFooter(New Range(Me, {part.Root}))).ToList()
		End Function

		Public ReadOnly Property Sections As IEnumerable(Of Section)
			Get
				Return _sections.AsReadOnly()
			End Get
		End Property

		Public Sub Save()
			_file.Save()
		End Sub

		''' <summary>
		''' Closes the document, saving it first when saveChanges is True.
		''' </summary>
		Public Sub Close(saveChanges As Object, ParamArray options() As Object)
			If TypeOf saveChanges Is Boolean AndAlso CBool(saveChanges) Then Save()
			_documents.Remove(Me)
		End Sub

		''' <summary>
		''' Writes a one-page PDF naming the document and the options, with its sections' headers, footers and text
		''' and its fields as they stand now.
		''' </summary>
		Public Sub ExportAsFixedFormat(outputFileName As String, exportFormat As WdExportFormat, openAfterExport As Boolean,
									   optimizeFor As WdExportOptimizeFor, range As WdExportRange, startPage As Integer, endPage As Integer,
									   item As WdExportItem, includeDocProps As Boolean, keepIRM As Boolean, createBookmarks As WdExportCreateBookmarks,
									   docStructureTags As Boolean, bitmapMissingFonts As Boolean, useISO19005_1 As Boolean, Optional extension As Object = Nothing)
			Dim lines As New List(Of String) From {
				"Source: " & _file.FullName,
				String.Format("Options: {0}, {1}{2}, {3}, {4}, {5}, document properties {6}, IRM kept {7}, structure tags {8}, missing fonts as bitmaps {9}, PDF/A {10}",
							  exportFormat, range, If(range = WdExportRange.wdExportFromTo, String.Format(" (pages {0} to {1})", startPage, endPage), ""),
							  item, optimizeFor, createBookmarks, includeDocProps, keepIRM, docStructureTags, bitmapMissingFonts, useISO19005_1)
			}
			For i = 0 To _sections.Count - 1
				lines.Add("Section " & (i + 1))
				lines.AddRange(_sections(i).Headers.SelectMany(Function(h) h.Range.Text).Select(Function(text) "  Header: " & text))
				lines.AddRange(_sections(i).Range.Fields.Select(Function(f) "  Field " & f.Code.Trim() & ": " & f.Result))
				lines.AddRange(_sections(i).Range.Text.Select(Function(text) "  " & text))
				lines.AddRange(_sections(i).Footers.SelectMany(Function(h) h.Range.Text).Select(Function(text) "  Footer: " & text))
			Next
			OfficeFile.WritePdf(outputFileName, "Word document " & _file.Name & " exported by the Word stand-in", lines)
		End Sub

		''' <summary>
		''' The value a field shows: for DOCPROPERTY the document's property of that name, for FILENAME the file's
		''' name (full name with \p). Nothing for any other field.
		''' </summary>
		Friend Function FieldValue(code As String) As String
			Dim match = Regex.Match(code, "^\s*(\S+)\s*(?:""([^""]*)""|(\S*))")
			Dim argument = match.Groups(2).Value & match.Groups(3).Value
			Select Case match.Groups(1).Value.ToUpperInvariant()
				Case "DOCPROPERTY"
					For Each part In _file.PropertyParts()
						' Custom properties are named by an attribute, the built-in ones by their element.
						Dim found = part.Root.Elements().FirstOrDefault(Function(e) String.Equals(OfficeFile.Attribute(e, "name"), argument, StringComparison.OrdinalIgnoreCase))
						If found Is Nothing Then found = part.Root.Elements().FirstOrDefault(Function(e) String.Equals(e.Name.LocalName, argument, StringComparison.OrdinalIgnoreCase))
						If found IsNot Nothing Then Return found.Value
					Next
				Case "FILENAME"
					Return If(code.IndexOf("\p", StringComparison.OrdinalIgnoreCase) >= 0, _file.FullName, _file.Name)
			End Select
			Return Nothing
		End Function

	End Class

	Public Class Section

		Friend Sub New(headers As List(Of HeaderFooter), range As Range, footers As List(Of HeaderFooter))
			Me.Headers = headers.AsReadOnly()
			Me.Range = range
			Me.Footers = footers.AsReadOnly()
		End Sub

		Public ReadOnly Property Headers As IEnumerable(Of HeaderFooter)
		Public ReadOnly Property Range As Range
		Public ReadOnly Property Footers As IEnumerable(Of HeaderFooter)

	End Class

	Public Class HeaderFooter

		Friend Sub New(range As Range)
			Me.Range = range
		End Sub

		Public ReadOnly Property Range As Range

	End Class

	''' <summary>
	''' A stretch of a document: a section's body, a header or a footer.
	''' </summary>
	Public Class Range

		Private ReadOnly _elements As List(Of XElement)

		Friend Sub New(document As Document, elements As IEnumerable(Of XElement))
			_elements = elements.ToList()
			Fields = New Fields(document, _elements)
		End Sub

		Public ReadOnly Property Fields As Fields

		Friend ReadOnly Property Text As IEnumerable(Of String)
			Get
				Return OfficeFile.Paragraphs(_elements)
			End Get
		End Property

	End Class

	''' <summary>
	''' The fields of a range: simple ones (one element holding code and result) and complex ones (a begin mark,
	''' code runs, a separator, result runs, an end mark). Fields nested in a field count as part of it.
	''' </summary>
	Public Class Fields
		Implements IEnumerable(Of Field)

		Private ReadOnly _fields As New List(Of Field)

		Friend Sub New(document As Document, elements As IEnumerable(Of XElement))
			Dim current As Field = Nothing
			Dim depth = 0
			Dim inResult = False
			For Each element In elements.SelectMany(Function(e) e.DescendantsAndSelf())
				Select Case element.Name.LocalName
					Case "fldSimple"
						If depth = 0 Then _fields.Add(New Field(document, OfficeFile.Attribute(element, "instr"), element))
					Case "fldChar"
						Select Case OfficeFile.Attribute(element, "fldCharType")
							Case "begin"
								depth += 1
								If depth = 1 Then
									current = New Field(document, "", Nothing)
									inResult = False
								End If
							Case "separate"
								If depth = 1 Then inResult = True
							Case "end"
								If depth = 1 AndAlso current IsNot Nothing Then _fields.Add(current)
								depth = Math.Max(0, depth - 1)
						End Select
					Case "instrText"
						If depth = 1 AndAlso Not inResult Then current.Code &= element.Value
					Case "t"
						If depth = 1 AndAlso inResult Then current.ResultTexts.Add(element)
				End Select
			Next
		End Sub

		Public Sub Update()
			For Each field In _fields
				field.Update()
			Next
		End Sub

		Public Function GetEnumerator() As IEnumerator(Of Field) Implements IEnumerable(Of Field).GetEnumerator
			Return _fields.GetEnumerator()
		End Function

		Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

	Public Class Field

		Private ReadOnly _document As Document
		Private ReadOnly _simpleField As XElement

		Friend Sub New(document As Document, code As String, simpleField As XElement)
			_document = document
			Me.Code = If(code, "")
			_simpleField = simpleField
			If simpleField IsNot Nothing Then ResultTexts.AddRange(simpleField.Descendants().Where(Function(e) e.Name.LocalName = "t"))
		End Sub

		Friend Property Code As String
		Friend ReadOnly Property ResultTexts As New List(Of XElement)

		Friend ReadOnly Property Result As String
			Get
				Return String.Concat(ResultTexts.Select(Function(t) t.Value))
			End Get
		End Property

		''' <summary>
		''' Puts the field's current value (see Document.FieldValue) into its result; a field without one keeps its
		''' result. Gives whether the result was set.
		''' </summary>
		Public Function Update() As Boolean
			Dim value = _document.FieldValue(Code)
			If value Is Nothing Then Return False
			If ResultTexts.Count = 0 Then
				If _simpleField Is Nothing Then Return False
				Dim text As New XElement(_simpleField.Name.Namespace + "t")
				_simpleField.Add(New XElement(_simpleField.Name.Namespace + "r", text))
				ResultTexts.Add(text)
			End If
			ResultTexts(0).Value = value
			For Each other In ResultTexts.Skip(1)
				other.Value = ""
			Next
			Return True
		End Function

	End Class

End Namespace
