' Stand-in for the CAD program's API: the files its exports, publishing, printing and screenshots
' write. Each is made from the input document and the call's options: a PDF is a real PDF page, a
' picture a real small image, any other format a short text naming the source and the options.

Imports System.Drawing
Imports System.IO
Imports iTextSharp.text.pdf

Namespace Inventor

	Friend Module OutputWriter

		''' <summary>What every output says about its source document.</summary>
		Public Function Describe(document As Document) As List(Of String)
			Dim lines As New List(Of String) From {
				$"Source: {document.FullFileName}",
				$"Document type: {document.DocumentType}",
				$"Part Number: {document.PropertySets.Item(PropertySets.DesignTrackingId).Item("Part Number").Value}"}
			If document.DocumentType = DocumentTypeEnum.kPartDocumentObject OrElse document.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
				lines.Add($"Model state: {document.ActiveModelState.Name}")
			End If
			If TypeOf document Is DrawingDocument Then
				lines.Add($"Sheets: {String.Join(", ", CType(document, DrawingDocument).Sheets.Select(Function(x) x.Name))}")
			End If
			If document.OpenOptions IsNot Nothing Then lines.Add($"Opened with: {String.Join("; ", document.OpenOptions.Describe())}")
			Return lines
		End Function

		Public Function DescribeOptions(options As NameValueMap) As IEnumerable(Of String)
			If options Is Nothing OrElse options.Count = 0 Then Return {"Options: none"}
			Return {"Options:"}.Concat(options.Describe().Select(Function(x) "  " & x))
		End Function

		Private Sub CreateFolder(fullFileName As String)
			Dim folder = Path.GetDirectoryName(Path.GetFullPath(fullFileName))
			If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
		End Sub

		Public Sub WriteText(fullFileName As String, title As String, lines As IEnumerable(Of String))
			CreateFolder(fullFileName)
			System.IO.File.WriteAllLines(fullFileName, {title}.Concat(lines))
		End Sub

		''' <summary>A minimal DXF whose comment lines (group 999) name the source and options.</summary>
		Public Sub WriteDxf(fullFileName As String, title As String, lines As IEnumerable(Of String))
			CreateFolder(fullFileName)
			Dim body As New List(Of String)
			For Each line In {title}.Concat(lines)
				body.Add("999")
				body.Add(line)
			Next
			body.AddRange({"0", "SECTION", "2", "ENTITIES", "0", "ENDSEC", "0", "EOF"})
			System.IO.File.WriteAllLines(fullFileName, body)
		End Sub

		''' <summary>A PDF with one page for each entry of pages, each page listing its lines.</summary>
		Public Sub WritePdf(fullFileName As String, title As String, pages As IEnumerable(Of IEnumerable(Of String)), Optional pageSize As iTextSharp.text.Rectangle = Nothing)
			CreateFolder(fullFileName)
			Using stream As New FileStream(fullFileName, FileMode.Create)
				Dim pdf As New iTextSharp.text.Document(If(pageSize, iTextSharp.text.PageSize.A4))
				PdfWriter.GetInstance(pdf, stream)
				pdf.AddTitle(title)
				pdf.Open()
				Dim first = True
				For Each page In pages
					If Not first Then pdf.NewPage()
					first = False
					pdf.Add(New iTextSharp.text.Paragraph(title))
					For Each line In page
						pdf.Add(New iTextSharp.text.Paragraph(line))
					Next
				Next
				pdf.Close()
			End Using
		End Sub

		''' <summary>A small picture of the given size with the lines written on it.</summary>
		Public Sub WriteBitmap(fullFileName As String, width As Integer, height As Integer, lines As IEnumerable(Of String))
			CreateFolder(fullFileName)
			Using picture As New Bitmap(Math.Max(width, 1), Math.Max(height, 1))
				Using graphics = System.Drawing.Graphics.FromImage(picture)
					graphics.Clear(System.Drawing.Color.White)
					graphics.DrawRectangle(Pens.SteelBlue, 0, 0, picture.Width - 1, picture.Height - 1)
					Dim top = 4.0F
					For Each line In lines
						graphics.DrawString(line, SystemFonts.DefaultFont, Brushes.Black, 4, top)
						top += SystemFonts.DefaultFont.GetHeight() + 2
					Next
				End Using
				picture.Save(fullFileName, ImageFormatOf(fullFileName))
			End Using
		End Sub

		Private Function ImageFormatOf(fullFileName As String) As Imaging.ImageFormat
			Select Case Path.GetExtension(fullFileName).ToLowerInvariant()
				Case ".jpg", ".jpeg" : Return Imaging.ImageFormat.Jpeg
				Case ".bmp" : Return Imaging.ImageFormat.Bmp
				Case ".gif" : Return Imaging.ImageFormat.Gif
				Case ".tif", ".tiff" : Return Imaging.ImageFormat.Tiff
				Case Else : Return Imaging.ImageFormat.Png
			End Select
		End Function

	End Module

	''' <summary>Writes data of a part; the flat pattern as DXF needs the flat pattern to exist.</summary>
	Public Class DataIO

		Private ReadOnly _definition As ComponentDefinition

		Friend Sub New(definition As ComponentDefinition)
			_definition = definition
		End Sub

		''' <summary>
		''' format names the data and its options, e.g. "FLAT PATTERN DXF?AcadVersion=2000&amp;…"; the
		''' written DXF lists them.
		''' </summary>
		Public Sub WriteDataToFile(format As String, fullFileName As String)
			Dim parts = format.Split({"?"c}, 2)
			If parts(0).Trim().StartsWith("FLAT PATTERN", StringComparison.OrdinalIgnoreCase) Then
				Dim sheetMetal = TryCast(_definition, SheetMetalComponentDefinition)
				If sheetMetal Is Nothing OrElse Not sheetMetal.HasFlatPattern Then Throw New InvalidOperationException($"'{_definition.Document.FullFileName}' has no flat pattern.")
			End If
			Dim lines = Describe(_definition.Document)
			lines.Add($"Data: {parts(0).Trim()}")
			If parts.Length > 1 Then lines.AddRange(parts(1).Split("&"c).Select(Function(x) "  " & x))
			WriteDxf(fullFileName, "Data written by the CAD program stand-in", lines)
		End Sub

	End Class

	''' <summary>Exports the model as a building component, in the format its file extension names.</summary>
	Public Class BIMComponent

		Private ReadOnly _document As Document

		Friend Sub New(document As Document)
			_document = document
		End Sub

		Public Sub ExportBuildingComponent(fullFileName As String)
			Dim format = Path.GetExtension(fullFileName).TrimStart("."c).ToUpperInvariant()
			WriteText(fullFileName, $"{format} building component exported by the CAD program stand-in", Describe(_document))
		End Sub

	End Class

	''' <summary>The application's view of a document and its camera.</summary>
	Public Class View

		Private ReadOnly _application As Application
		Friend ReadOnly Document As Document
		Friend Fitted As Boolean

		Friend Sub New(application As Application, document As Document)
			_application = application
			Me.Document = document
			Camera = New Camera(Me)
		End Sub

		Public ReadOnly Property Camera As Camera

		Public Sub Fit()
			Fitted = True
		End Sub

		''' <summary>What the view shows: the document, its design view, how it is turned and what is hidden.</summary>
		Friend Function Describe() As List(Of String)
			Dim lines = OutputWriter.Describe(Document)
			Dim definition = Document.ComponentDefinition
			If definition IsNot Nothing Then lines.Add($"Design view: {definition.RepresentationsManager.ActiveDesignViewRepresentation.Name}")
			lines.Add($"View: {Camera.Orientation}{If(Fitted, ", zoomed to fit", "")}")
			Dim hidden = _application.CommandManager.ControlDefinitions.List.OfType(Of ButtonDefinition)().Where(Function(x) x.IsToggle AndAlso Not x.Pressed).Select(Function(x) x.InternalName).ToList()
			If hidden.Any Then lines.Add($"Hidden: {String.Join(", ", hidden)}")
			Return lines
		End Function

	End Class

	Public Class Camera

		Private ReadOnly _view As View
		Friend Orientation As String = "current"

		Friend Sub New(view As View)
			_view = view
		End Sub

		''' <summary>Writes a picture of the view; its format follows the file extension.</summary>
		Public Sub SaveAsBitmap(fullFileName As String, Optional width As Integer = 0, Optional height As Integer = 0)
			WriteBitmap(fullFileName, If(width > 0, width, 640), If(height > 0, height, 480), _view.Describe())
		End Sub

	End Class

	''' <summary>
	''' Prints a drawing. There are no printers here: a print is a PDF, one page for each printed
	''' sheet, written to the folder "Printers\&lt;printer&gt;" under the temporary folder.
	''' </summary>
	Public Class DrawingPrintManager

		Private ReadOnly _document As DrawingDocument

		Friend Sub New(document As DrawingDocument)
			_document = document
		End Sub

		Public Property Printer As String
		Public Property AllColorsAsBlack As Boolean
		Public Property RemoveLineWeights As Boolean
		Public Property Rotate90Degrees As Boolean
		Public Property ColorMode As PrintColorModeEnum
		Public Property Orientation As PrintOrientationEnum
		Public Property PaperSize As PaperSizeEnum
		Public Property PrintRange As PrintRangeEnum = PrintRangeEnum.kPrintAllSheets
		Public Property ScaleMode As PrintScaleModeEnum
		Public Property PaperSource As Integer

		''' <summary>The folder the printer's output goes to.</summary>
		Friend ReadOnly Property PrinterFolder As String
			Get
				Dim name = If(String.IsNullOrWhiteSpace(Printer), "Default", Printer).Trim("\"c, "/"c)
				For Each c In "<>:""/\|?*".ToCharArray().Union(Path.GetInvalidFileNameChars())
					name = name.Replace(c, "_"c)
				Next
				Return Path.Combine(Path.GetTempPath(), "Printers", name)
			End Get
		End Property

		Public Sub SubmitPrint()
			Dim sheets = If(PrintRange = PrintRangeEnum.kPrintCurrentSheet, {_document.ActiveSheet}, _document.Sheets.List.ToArray())
			Dim settings = {
				$"Printer: {If(String.IsNullOrWhiteSpace(Printer), "Default", Printer)}",
				$"Paper: {PaperSize}, {Orientation}{If(Rotate90Degrees, ", rotated 90 degrees", "")}, source {PaperSource}",
				$"Colour: {ColorMode}{If(AllColorsAsBlack, ", all colours as black", "")}{If(RemoveLineWeights, ", no line weights", "")}",
				$"Scale: {ScaleMode}, range: {PrintRange}"}
			Dim pages = sheets.Select(Function(x) Describe(_document).Concat({$"Printed sheet: {x.Name} ({x.Width} x {x.Height} cm)"}).Concat(settings)).ToList()
			Dim target = Path.Combine(PrinterFolder, Path.GetFileName(_document.FullFileName) & ".pdf")
			Dim number = 1
			While System.IO.File.Exists(target)
				number += 1
				target = Path.Combine(PrinterFolder, $"{Path.GetFileName(_document.FullFileName)} ({number}).pdf")
			End While
			Dim pageSize = If(PaperSize = PaperSizeEnum.kPaperSizeA, iTextSharp.text.PageSize.Letter, iTextSharp.text.PageSize.A4)
			If (Orientation = PrintOrientationEnum.kLandscapeOrientation) Xor Rotate90Degrees Then pageSize = pageSize.Rotate()
			WritePdf(target, "Printed by the CAD program stand-in", pages, pageSize)
		End Sub

	End Class

End Namespace
