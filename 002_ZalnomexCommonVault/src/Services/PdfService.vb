' Works on PDF files with iTextSharp: stamping a watermark text on every page, joining files into
' one, joining them with one bookmark per source file, and splitting a file into single-page files
' in a temp folder. The watermark text comes from NamingSchemeService, using the source path as
' the attachment name. The font, size, colour, opacity, angle and layer come from the
' WatermarkerBase settings. Each shared method stands alone and works only through file paths.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports System.IO

Namespace Services
    Public Class PdfService
        ''' <summary>
        ''' Function that will watermark incoming PDF file
        ''' </summary>
        Public Shared Function WriteToPdf(sourceFile As String, targetFile As String, parentFile As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, pdfWatermark As WatermarkerBase) As Byte()

            Try
                ' The stamper's output goes to memory first, so the same bytes can be written to
                ' targetFile and also returned.
                Using pdfReader As New PdfReader(sourceFile)
                Using fileStream As New MemoryStream
                    Dim pdfStamper As New PdfStamper(pdfReader, fileStream)
                    Dim numberOfPages = pdfReader.NumberOfPages

                    For i = 1 To numberOfPages
                        Dim pageSize = pdfReader.GetPageSizeWithRotation(i)
                        Dim x = pageSize.Width / 2
                        Dim y = pageSize.Height / 2
                        Dim pdfContent As PdfContentByte

                        If (pdfWatermark.TextUnderContent) Then
                            pdfContent = pdfStamper.GetUnderContent(i)
                        Else
                            pdfContent = pdfStamper.GetOverContent(i)
                        End If

                        ' A new graphics state on each page carries the opacity, and the
                        ' SaveState/RestoreState pair around the text limits it to the watermark.
                        Dim gState As PdfGState = New PdfGState
                        gState.FillOpacity = pdfWatermark.Opacity
                        gState.StrokeOpacity = pdfWatermark.Opacity

                        'Set watermark Text Attributes 
                        pdfContent.SaveState()
                        pdfContent.SetGState(gState)

                        pdfContent.BeginText()
                        Dim _bf As BaseFont

                        Select Case pdfWatermark.SelectedFontType
                            Case FontType.System
                                ' A System font is given as an iText font name with Windows-1252
                                ' encoding; an External font is loaded from a TTF of that name in
                                ' the Windows Fonts folder with Identity-H encoding. Neither font
                                ' is embedded.
                                _bf = BaseFont.CreateFont(pdfWatermark.SelectedFont, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
                            Case FontType.External
                                _bf = BaseFont.CreateFont($"C:\WINDOWS\Fonts\{pdfWatermark.SelectedFont}.ttf", BaseFont.IDENTITY_H, BaseFont.NOT_EMBEDDED)
                        End Select

                        ' Font size scales with the page's aspect ratio, e.g. a 612 x 792 portrait
                        ' page with FontSize 48 gets CInt(0.7727 * 48) = 37, while a landscape
                        ' page gets more than 48.
                        pdfContent.SetFontAndSize(_bf, CInt(pageSize.Width / pageSize.Height * pdfWatermark.FontSize))
                        pdfContent.SetColorFill(New BaseColor(pdfWatermark.FontColor.R, pdfWatermark.FontColor.G, pdfWatermark.FontColor.B))

                        'Position the watermark in the center of the page
                        Dim degrees As Single = GetHypotenuseAngleInDegreesFrom(pageSize.Height, pageSize.Width, pdfWatermark.Angle)
                        ' Evaluated again on every page with the same inputs, so each page makes
                        ' its own Vault property request for the parent.
                        Dim newName = NamingSchemeService.GetNameByNameScheme(pdfWatermark.NamingScheme, sourceFile, parentFile)

                        pdfContent.ShowTextAligned(PdfContentByte.ALIGN_CENTER, newName, x, y, degrees)
                        pdfContent.EndText()
                        pdfContent.RestoreState()
                    Next

                    ' Flattening turns form fields into static page content; closing the stamper
                    ' writes the finished PDF into the memory stream, so it must come before
                    ' ToArray.
                    pdfStamper.FormFlattening = True
                    pdfStamper.Close()
                    pdfReader.Close()

                    'Save the PDF with watermark
                    IO.File.WriteAllBytes(targetFile, fileStream.ToArray())
                    Return fileStream.ToArray()
                End Using
                End Using

            Catch
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Returns atan2(opposite, adjacent) in radians times _angle / PI, e.g. a 612 x 792 page
        ''' gives atan2(792, 612) ≈ 0.9127, so _angle 180 yields about 52.3 and _angle 90 about
        ''' 26.1.
        ''' </summary>
        Private Shared Function GetHypotenuseAngleInDegreesFrom(opposite As Double, adjacent As Double, _angle As Integer) As Double
            Dim angleInRadians As Double = Math.Atan2(opposite, adjacent)
            Dim angleInDegrees As Double = angleInRadians * (_angle / Math.PI)
            Return angleInDegrees
        End Function

        ''' <summary>
        ''' Replaces any existing target after creating its folder, then copies every page of each
        ''' source in list order.
        ''' </summary>
        Public Shared Sub MergedPDFs(targetPDF As String, sourcePDFs As List(Of String))
            FileService.DeleteFile(targetPDF)
            FileService.CreateDir(Path.GetDirectoryName(targetPDF), False)
            Using fs As New FileStream(targetPDF, FileMode.Create)
                ' A4 is only the starting document size; PdfCopy keeps each imported page's own
                ' size.
                Dim document As New Document(PageSize.A4)
                Dim pdf As PdfCopy = New PdfCopy(document, fs)
                Dim reader As PdfReader
                document.Open()
                For Each sourcePDF In sourcePDFs
                    reader = New PdfReader(sourcePDF)
                    pdf.AddDocument(reader)
                    pdf.FreeReader(reader)
                    reader.Close()
                Next sourcePDF
                If Not document Is Nothing Then
                    document.Close()
                End If
                If Not pdf Is Nothing Then
                    pdf.Close()
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Needs at least one source file, and pageName needs an entry for each source file, used
        ''' as that file's bookmark title.
        ''' </summary>
        Public Shared Sub MergeFiles(destinationFile As String, sourceFiles As List(Of String), pageName As List(Of String))
            Dim output As FileStream = Nothing
            Try

                Dim f As Integer = 0
                Dim reader = New PdfReader(sourceFiles(f))
                Dim n = reader.NumberOfPages
                Dim document = New Document(reader.GetPageSizeWithRotation(1))
                output = New FileStream(destinationFile, FileMode.Create)
                Dim writer = PdfWriter.GetInstance(document, output)
                document.Open()
                Dim cb = writer.DirectContent
                Dim page As PdfImportedPage
                Dim rotation As Integer
                Dim i As Integer = 0
                Dim newBookmark As Boolean = True
                ' f walks the source files and p walks the current reader's pages; p is
                ' incremented before use, so it runs from 1 to n.
                Do While f < sourceFiles.Count
                    Dim p = 0
                    Do While p < n
                        p += 1
                        document.SetPageSize(reader.GetPageSizeWithRotation(p))
                        document.NewPage()
                        If newBookmark Then

                            ' A Chapter added on the first page of each file becomes a numbered
                            ' outline entry, e.g. file 1 gets bookmark 1 titled pageName(0).
                            Dim chapBookmark = New Chapter(pageName(i), i + 1)
                            document.Add(chapBookmark)
                            newBookmark = False
                            i += 1
                        End If
                        page = writer.GetImportedPage(reader, p)
                        rotation = reader.GetPageRotation(p)

                        If rotation = 90 OrElse rotation = 270 Then
                            ' For 90 and 270 degree pages the matrix maps (x, y) to (y, height -
                            ' x): it turns the content a quarter turn and shifts it up by the
                            ' rotated height so it stays on the page.
                            cb.AddTemplate(page, 0, -1.0F, 1.0F, 0, 0, reader.GetPageSizeWithRotation(p).Height)
                        Else
                            cb.AddTemplate(page, 1.0F, 0, 0, 1.0F, 0, 0)
                        End If

                    Loop
                    writer.FreeReader(reader)
                    reader.Close()
                    f += 1
                    If f < sourceFiles.Count Then
                        reader = New PdfReader(sourceFiles(f))
                        n = reader.NumberOfPages
                        newBookmark = True
                    End If
                Loop

                document.Close()
            Catch
                ' On failure the output stream is closed before the exception is rethrown, which
                ' releases the file handle.
                If output IsNot Nothing Then output.Close()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Writes each page of _fname to its own file in a new GUID-named temp folder and returns
        ''' the paths in page order.
        ''' </summary>
        Public Shared Function SplitPDF(_fname As String, _delimiter As String) As List(Of String)
            Try

                Dim _lResult As New List(Of String)

                Dim _fInfo = New FileInfo(_fname)
                ' Keeps the name up to the last dot; for a name with no dot, LastIndexOf returns
                ' -1 and Substring throws.
                Dim _fnwoe = _fInfo.Name.Substring(0, _fInfo.Name.LastIndexOf("."))
                Dim _tmpFolder = System.IO.Path.GetTempPath() + "\" + System.Guid.NewGuid.ToString()

                Using _reader As New PdfReader(_fname)
                    Dim _ri As Integer = 0
                    For Each _page As Integer In Enumerable.Range(1, _reader.NumberOfPages)
                        _ri += 1
                        Dim _pageNumberString As String
                        ' Pages below 10 are padded to two digits, e.g. "report.pdf" with
                        ' delimiter "_" gives "report_03.pdf" for page 3 and "report_12.pdf" for
                        ' page 12.
                        If _ri < 10 Then
                            _pageNumberString = _delimiter + "0" + CStr(_ri) + ".pdf"
                        Else
                            _pageNumberString = _delimiter + CStr(_ri) + ".pdf"
                        End If

                        Dim _outFile As String = _tmpFolder & "\" & _fnwoe & _pageNumberString
                        Dim _outFolder = System.IO.Path.GetDirectoryName(_outFile)
                        If Not System.IO.Directory.Exists(_outFolder) Then
                            System.IO.Directory.CreateDirectory(_outFolder)
                        End If

                        _lResult.Add(_outFile)

                        Dim _document As New Document()
                        Using _outStream As New System.IO.FileStream(_outFile, FileMode.Create)
                        Dim _stamper As New PdfCopy(_document, _outStream)
                        _document.Open()
                        ' Each output document receives exactly one imported page, page _ri of the
                        ' source.
                        _stamper.AddPage(_stamper.GetImportedPage(_reader, _ri))
                        _document.Close()
                        End Using
                    Next
                    Return _lResult
                End Using
            Catch ex As Exception
                Throw
            End Try
        End Function


    End Class
End Namespace
