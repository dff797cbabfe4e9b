' Stand-in for AutoCAD's plot and save output: writes the files that the AutoCAD stand-in's commands name.
Imports System.IO
Imports iTextSharp.text.pdf
Imports Pdf = iTextSharp.text

Namespace Autodesk.AutoCAD.Interop

	''' <summary>
	''' A PDF output is a real one-page PDF; the other formats (DWG, DXF, DWF) get a small text body. Both name the
	''' source drawing and the options the command gave.
	''' </summary>
	Friend Module OutputFile

		Friend Sub WritePdf(fullName As String, title As String, lines As IEnumerable(Of String))
			Using stream As New FileStream(fullName, FileMode.Create, FileAccess.Write)
				Dim document As New Pdf.Document(Pdf.PageSize.A4)
				PdfWriter.GetInstance(document, stream)
				document.AddTitle(title)
				document.Open()
				document.Add(New Pdf.Paragraph(title))
				For Each line In lines
					document.Add(New Pdf.Paragraph(line))
				Next
				document.Close()
			End Using
		End Sub

		Friend Sub WriteText(fullName As String, title As String, lines As IEnumerable(Of String))
			File.WriteAllLines(fullName, {title}.Concat(lines))
		End Sub

	End Module

End Namespace
