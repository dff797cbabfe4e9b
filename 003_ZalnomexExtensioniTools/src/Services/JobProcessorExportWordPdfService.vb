' Exports the job's Word document from its work-folder path to a PDF at TargetFileFullName. When
' UpdateDocumentAttributes is set, the file is checked out first and refreshed by
' UpdateWordDocumentHeaderFooter, which updates the fields and saves. It is then checked in and
' opened again for export. The fileCheckedOutByJob flag tells the Catch block whether a checkout
' is still open and must be undone. The Finally block always calls KillWord, so a failed run does
' not leave Word running.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services

Namespace Services
    Public Class JobProcessorExportWordPdfService
        Inherits JobProcessorExportServiceBase

        Public ReadOnly Property JobConfiguration() As JobProcessorExportWordPdf
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportWordPdf)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)

        End Sub

        Public Overrides Sub SaveCopy()
            ' Set only while the file is checked out by this job and not yet checked in.
            Dim fileCheckedOutByJob As Boolean = False

            Try

                Dim wordApp As New Microsoft.Office.Interop.Word.Application() With {
                    .Visible = True
                }


                Dim wordDocument As Microsoft.Office.Interop.Word.Document


                'get and update properties
                If JobConfiguration.UpdateDocumentAttributes Then
                    JobData.CheckOutFile(True)
                    fileCheckedOutByJob = True
                    ' Opens, refreshes, saves and closes the document, so the file is opened again
                    ' below for export.
                    UpdateWordDocumentHeaderFooter(JobData.EntityWorkFolderFullName, wordApp)
                    JobData.CheckInFile("Property fields updated")
                    fileCheckedOutByJob = False
                    ' Both branches open the same path; they differ only in whether the update and
                    ' check-in ran first.
                    Dim docs As Microsoft.Office.Interop.Word.Documents = wordApp.Documents
                    Dim doc As Microsoft.Office.Interop.Word.Document = docs.Open(JobData.EntityWorkFolderFullName)
                    wordDocument = doc
                Else
                    Dim docs As Microsoft.Office.Interop.Word.Documents = wordApp.Documents
                    Dim doc As Microsoft.Office.Interop.Word.Document = docs.Open(JobData.EntityWorkFolderFullName)
                    wordDocument = doc
                End If

                'export
                Dim paramExportFormat As Microsoft.Office.Interop.Word.WdExportFormat = Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF
                Dim paramOpenAfterExport As Boolean = False
                Dim paramExportOptimizeFor As Microsoft.Office.Interop.Word.WdExportOptimizeFor = Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForPrint
                Dim paramExportRange As Microsoft.Office.Interop.Word.WdExportRange = Microsoft.Office.Interop.Word.WdExportRange.wdExportAllDocument
                ' Zero start and end pages are ignored with wdExportAllDocument and only count
                ' once the range becomes wdExportFromTo.
                Dim paramStartPage As Integer = 0
                Dim paramEndPage As Integer = 0
                ' For example, ExportFromPage 3 and ExportToPage 5 export only pages 3 to 5.
                If JobConfiguration.ExportSpecifiedPages Then
                    paramStartPage = JobConfiguration.ExportFromPage
                    paramEndPage = JobConfiguration.ExportToPage
                    paramExportRange = Microsoft.Office.Interop.Word.WdExportRange.wdExportFromTo
                End If
                ' Exports the document including markup, with document properties, Word bookmarks
                ' and structure tags.
                Dim paramExportItem As Microsoft.Office.Interop.Word.WdExportItem = Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentWithMarkup
                Dim paramIncludeDocProps As Boolean = True
                Dim paramKeepIRM As Boolean = True
                Dim paramCreateBookmarks As Microsoft.Office.Interop.Word.WdExportCreateBookmarks = Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateWordBookmarks
                Dim paramDocStructureTags As Boolean = True
                Dim paramBitmapMissingFonts As Boolean = True
                ' False means no PDF/A-1 conformance is requested.
                Dim paramUseISO19005_1 As Boolean = False
                Dim vsoDocument As Microsoft.Office.Interop.Word.Document
                ' Only a second name for wordDocument; the same document is exported.
                vsoDocument = wordDocument
                vsoDocument.ExportAsFixedFormat(
                    TargetFileFullName,
                    paramExportFormat, paramOpenAfterExport,
                    paramExportOptimizeFor, paramExportRange, paramStartPage,
                    paramEndPage, paramExportItem, paramIncludeDocProps,
                    paramKeepIRM, paramCreateBookmarks, paramDocStructureTags,
                    paramBitmapMissingFonts, paramUseISO19005_1, Type.Missing)

                'close word and document
                vsoDocument.Close(False, Type.Missing, Type.Missing)
                ' Quit takes only missing arguments, so Word's defaults apply to saving open
                ' documents.
                wordApp.Quit(Type.Missing, Type.Missing, Type.Missing)

            Catch ex As Exception
                ' A checkout the job made and did not check in is undone.
                If fileCheckedOutByJob Then JobData.UndoCheckOutFile()
                ' Rethrown after any undo so the job still fails.
                Throw ex
            Finally
                ' Runs after Quit too, so any remaining Word process is ended.
                ProcessService.KillWord()
            End Try

        End Sub

        ''' <summary>
        ''' Shared and given the application, so it needs no instance; it refreshes the fields in
        ''' each section's headers, body and footers, then saves.
        ''' </summary>
        Public Shared Sub UpdateWordDocumentHeaderFooter(documentFullName As String, app As Microsoft.Office.Interop.Word.Application)
            Dim doc As Microsoft.Office.Interop.Word.Document

            ' Clears read-only so doc.Save can write the file.
            FileService.SetFileAttributes(documentFullName, IO.FileAttributes.Normal)

            Dim docs As Microsoft.Office.Interop.Word.Documents = app.Documents
            doc = docs.Open(documentFullName)
            For Each section As Microsoft.Office.Interop.Word.Section In doc.Sections
                For Each header As Microsoft.Office.Interop.Word.HeaderFooter In section.Headers
                    header.Range.Fields.Update()
                Next

                ' Body fields are updated one at a time, while header and footer fields use their
                ' collection's Update.
                For Each field As Microsoft.Office.Interop.Word.Field In section.Range.Fields
                    field.Update()
                Next

                For Each footer As Microsoft.Office.Interop.Word.HeaderFooter In section.Footers
                    footer.Range.Fields.Update()
                Next
            Next

            doc.Save()
            ' The document was already saved, so closing with False discards nothing updated
            ' above.
            doc.Close(False, Type.Missing, Type.Missing)

        End Sub

    End Class
End Namespace
