' Exports the job's Visio file, opened from its work-folder path, to a PDF at TargetFileFullName.
' When UpdateDocumentAttributes is set, the file is first checked out, opened and resaved through
' UpdateVisioDocument, then checked back in before being reopened for export. The local
' fileCheckedOutByJob flag links the Try and Catch blocks, so a failure only undoes a checkout
' that has not yet been checked in. The Finally block kills Visio whether the export succeeds or
' fails.
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services
    Public Class JobProcessorExportVisioPdfService
        Inherits JobProcessorExportServiceBase

        Public ReadOnly Property JobConfiguration() As JobProcessorExportVisioPdf
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportVisioPdf)
            End Get

        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Overrides Sub SaveCopy()
            ' True only between CheckOutFile and CheckInFile; the Catch block reads it to decide
            ' whether an undo of the checkout is needed.
            Dim fileCheckedOutByJob As Boolean = False


            Try

                Dim vsoApplication As New Microsoft.Office.Interop.Visio.Application() With {
                    .Visible = True
                }

                Dim vsoDocument As Microsoft.Office.Interop.Visio.Document

                'get and update properties
                If JobConfiguration.UpdateDocumentAttributes Then
                    JobData.CheckOutFile(True)
                    fileCheckedOutByJob = True
                    ' Opens, saves and closes the file on the same Visio application, so the
                    ' document has to be opened again after check-in.
                    UpdateVisioDocument(JobData.EntityWorkFolderFullName, vsoApplication)
                    JobData.CheckInFile("Property fields updated")
                    fileCheckedOutByJob = False
                    vsoDocument = vsoApplication.Documents.Open(JobData.EntityWorkFolderFullName)
                Else
                    vsoDocument = vsoApplication.Documents.Open(JobData.EntityWorkFolderFullName)
                End If

                'export
                Dim vis = Microsoft.Office.Interop.Visio.VisPrintOutRange.visPrintAll
                ' With visPrintAll the -1 values are passed through but no range is set; only
                ' visPrintFromTo uses them, e.g. ExportFromPage 2 and ExportToPage 4 give pages 2
                ' to 4.
                Dim fromPage As Integer = -1
                Dim toPage As Integer = -1
                If JobConfiguration.ExportSpecifiedPages Then
                    fromPage = JobConfiguration.ExportFromPage
                    toPage = JobConfiguration.ExportToPage
                    vis = Microsoft.Office.Interop.Visio.VisPrintOutRange.visPrintFromTo
                End If

                ' The export is called through the IVDocument interface of the same COM document.
                Dim visioDocument = CType(vsoDocument, Microsoft.Office.Interop.Visio.IVDocument)

                visioDocument.ExportAsFixedFormat(
                    Microsoft.Office.Interop.Visio.VisFixedFormatTypes.visFixedFormatPDF,
                    TargetFileFullName,
                    Microsoft.Office.Interop.Visio.VisDocExIntent.visDocExIntentPrint,
                    vis,
                    fromPage,
                    toPage,
                    False,
                    True,
                    True,
                    True,
                    False,
                    Nothing)

                'close visio and document
                vsoDocument.Close()
                vsoApplication.Quit()

            Catch ex As Exception
                ' A checkout the job made and did not check in is undone.
                If fileCheckedOutByJob Then JobData.UndoCheckOutFile()
                ' Rethrown after any undo, so the caller still sees the failure.
                Throw ex
            Finally
                ' Runs after Quit as well, ending any Visio process the job left behind.
                ProcessService.KillVisio()
            End Try

        End Sub

        ''' <summary>
        ''' Opening and saving with no edits is the whole update; any change comes from what Visio
        ''' itself does to the file on open and save.
        ''' </summary>
        Private Sub UpdateVisioDocument(documentFullName As String, app As Microsoft.Office.Interop.Visio.Application)
            Dim doc As Microsoft.Office.Interop.Visio.Document

            ' Normal clears a read-only flag on the local copy, so Save can write it.
            FileService.SetFileAttributes(documentFullName, IO.FileAttributes.Normal)

            doc = app.Documents.Open(documentFullName)

            doc.Save()
            doc.Close()

        End Sub

    End Class
End Namespace
