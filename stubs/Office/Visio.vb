' Stand-in for Visio's interop (Microsoft.Office.Interop.Visio): the application, its documents and their export.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Visio

	Public Enum VisPrintOutRange
		visPrintAll
		visPrintFromTo
	End Enum

	Public Enum VisFixedFormatTypes
		visFixedFormatPDF
	End Enum

	Public Enum VisDocExIntent
		visDocExIntentPrint
	End Enum

	''' <summary>
	''' The running Visio. There is no COM here: Visual Basic's CreateObject("Visio.Application") finds this class by
	''' its ProgId.
	''' </summary>
	<ProgId("Visio.Application")>
	Public Class Application

		Public Property Visible As Boolean
		Public ReadOnly Property Documents As New Documents

		''' <summary>
		''' Ends Visio; documents still open are closed without saving.
		''' </summary>
		Public Sub Quit()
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

	Public Interface IVDocument
		Sub ExportAsFixedFormat(format As VisFixedFormatTypes, outputFileName As String, intent As VisDocExIntent, printRange As VisPrintOutRange,
								fromPage As Integer, toPage As Integer, ParamArray options() As Object)
	End Interface

	''' <summary>
	''' A drawing opened from a file. A .vsdx gives its pages in order with their shapes' text; any other file gives
	''' no pages.
	''' </summary>
	Public Class Document
		Implements IVDocument

		Private ReadOnly _documents As Documents
		Private ReadOnly _file As OfficeFile
		Private ReadOnly _pages As New List(Of KeyValuePair(Of String, XDocument))

		Friend Sub New(documents As Documents, file As OfficeFile)
			_documents = documents
			_file = file
			' The drawing's part points at the page list, whose entries point at the pages.
			Dim mainPartName = file.MainPartName()
			If mainPartName Is Nothing Then Return
			Dim pagesPartName = file.RelatedPartName(mainPartName, Function(r) If(r.Attribute("Type")?.Value, "").EndsWith("/pages"))
			Dim pages = file.Part(pagesPartName)
			If pages Is Nothing Then Return
			For Each page In pages.Root.Elements().Where(Function(e) e.Name.LocalName = "Page")
				Dim relationship = page.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Rel")
				_pages.Add(New KeyValuePair(Of String, XDocument)(
						   If(OfficeFile.Attribute(page, "Name"), OfficeFile.Attribute(page, "NameU")),
						   file.Part(file.RelatedPartName(pagesPartName, OfficeFile.RelationshipId(relationship)))))
			Next
		End Sub

		Public Sub Save()
			_file.Save()
		End Sub

		Public Sub Close()
			_documents.Remove(Me)
		End Sub

		''' <summary>
		''' Writes a one-page PDF naming the drawing and the options, with the text of each exported page (all, or
		''' fromPage to toPage counted from 1).
		''' </summary>
		Public Sub ExportAsFixedFormat(format As VisFixedFormatTypes, outputFileName As String, intent As VisDocExIntent, printRange As VisPrintOutRange,
									   fromPage As Integer, toPage As Integer, ParamArray options() As Object) Implements IVDocument.ExportAsFixedFormat
			Dim pages = _pages.Select(Function(p, i) New With {.Number = i + 1, .Name = p.Key, .Part = p.Value}).
				Where(Function(p) printRange = VisPrintOutRange.visPrintAll OrElse (p.Number >= fromPage AndAlso p.Number <= toPage)).ToList()
			Dim lines As New List(Of String) From {
				"Source: " & _file.FullName,
				String.Format("Options: {0}, {1}, {2}{3}, {4}", format, intent, printRange,
							  If(printRange = VisPrintOutRange.visPrintFromTo, String.Format(" (pages {0} to {1})", fromPage, toPage), ""),
							  String.Join(", ", options.Select(Function(o) If(o, "none"))))
			}
			For Each page In pages
				lines.Add(String.Format("Page {0}: {1}", page.Number, page.Name))
				If page.Part IsNot Nothing Then
					lines.AddRange(page.Part.Descendants().Where(Function(e) e.Name.LocalName = "Text").
								   Select(Function(e) e.Value.Trim()).Where(Function(text) text.Length > 0).Select(Function(text) "  " & text))
				End If
			Next
			OfficeFile.WritePdf(outputFileName, "Visio drawing " & _file.Name & " exported by the Visio stand-in", lines)
		End Sub

	End Class

End Namespace
