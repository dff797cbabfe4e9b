' Stand-in for PowerPoint's interop (Microsoft.Office.Interop.PowerPoint): the application, its presentations and their export.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

	Public Enum PpFixedFormatType
		ppFixedFormatTypePDF
	End Enum

	Public Enum PpFixedFormatIntent
		ppFixedFormatIntentScreen
	End Enum

	Public Enum PpPrintHandoutOrder
		ppPrintHandoutVerticalFirst
	End Enum

	Public Enum PpPrintOutputType
		ppPrintOutputSlides
	End Enum

	Public Enum PpPrintRangeType
		ppPrintAll
	End Enum

	''' <summary>
	''' The running PowerPoint. There is no COM here: Visual Basic's CreateObject("PowerPoint.Application") finds this
	''' class by its ProgId.
	''' </summary>
	<ProgId("PowerPoint.Application")>
	Public Class Application

		Public Property Visible As MsoTriState
		Public ReadOnly Property Presentations As New Presentations

		''' <summary>
		''' Ends PowerPoint; presentations still open are closed without saving.
		''' </summary>
		Public Sub Quit()
			Presentations.CloseAll()
		End Sub

	End Class

	Public Class Presentations

		Private ReadOnly _open As New List(Of Presentation)

		Friend Sub New()
		End Sub

		Public Function Open(fileName As String, ParamArray options() As MsoTriState) As Presentation
			Dim presentation As New Presentation(Me, New OfficeFile(fileName))
			_open.Add(presentation)
			Return presentation
		End Function

		Friend Sub Remove(presentation As Presentation)
			_open.Remove(presentation)
		End Sub

		Friend Sub CloseAll()
			_open.Clear()
		End Sub

	End Class

	''' <summary>
	''' A presentation opened from a file. A .pptx gives its slides in order with their text; any other file gives
	''' no slides.
	''' </summary>
	Public Class Presentation

		Private ReadOnly _presentations As Presentations
		Private ReadOnly _file As OfficeFile
		Private ReadOnly _slides As New List(Of List(Of String))

		Friend Sub New(presentations As Presentations, file As OfficeFile)
			_presentations = presentations
			_file = file
			' The slide list of the presentation part points at the slides in show order.
			Dim mainPartName = file.MainPartName()
			Dim main = file.Part(mainPartName)
			If main Is Nothing Then Return
			For Each slide In main.Descendants().Where(Function(e) e.Name.LocalName = "sldId")
				Dim part = file.Part(file.RelatedPartName(mainPartName, OfficeFile.RelationshipId(slide)))
				_slides.Add(If(part Is Nothing, New List(Of String), OfficeFile.Paragraphs({part.Root}).ToList()))
			Next
		End Sub

		Public Sub Save()
			_file.Save()
		End Sub

		Public Sub Close()
			_presentations.Remove(Me)
		End Sub

		''' <summary>
		''' Writes a one-page PDF naming the presentation and the options, with the text of each slide.
		''' </summary>
		Public Sub ExportAsFixedFormat(path As String, formatType As PpFixedFormatType, intent As PpFixedFormatIntent, ParamArray options() As Object)
			Dim lines As New List(Of String) From {
				"Source: " & _file.FullName,
				String.Format("Options: {0}, {1}, {2}", formatType, intent, String.Join(", ", options.Select(Function(o) If(o, "none"))))
			}
			For i = 0 To _slides.Count - 1
				lines.Add("Slide " & (i + 1))
				lines.AddRange(_slides(i).Select(Function(text) "  " & text))
			Next
			OfficeFile.WritePdf(path, "PowerPoint presentation " & _file.Name & " exported by the PowerPoint stand-in", lines)
		End Sub

	End Class

End Namespace
