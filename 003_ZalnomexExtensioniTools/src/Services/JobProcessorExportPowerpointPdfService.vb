' Converts a PowerPoint file in the job's working folder to PDF by automating PowerPoint through
' interop. When configured, the file is first checked out, opened and resaved in PowerPoint, and
' checked in again before the export. If anything fails, only a checkout still held by the job is
' undone, and the exception is rethrown. PowerPoint processes are killed in every outcome.
Imports Zalnomex.Common.Vault.Models
Imports System.IO
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services

Namespace Services

  Public Class JobProcessorExportPowerpointPdfService
    Inherits JobProcessorExportServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportPowerpointPdf
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportPowerpointPdf)
      End Get
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData)
      MyBase.New(jobConfiguration, jobData)
    End Sub

    Public Overrides Sub SaveCopy()
      ' True only between a checkout and its check-in, so the catch block undoes a checkout that
      ' this job made and has not yet completed.
      Dim fileCheckedOutByJob As Boolean = False

      Try

        ' Start PowerPoint (create a new "instance" of the program)
        Dim locApplication As New Microsoft.Office.Interop.PowerPoint.Application With {.Visible = Microsoft.Office.Core.MsoTriState.msoTrue}

        Dim locDoc As Microsoft.Office.Interop.PowerPoint.Presentation

        With locApplication
          If JobConfiguration.UpdateDocumentAttributes Then
            JobData.CheckOutFile(True)
            fileCheckedOutByJob = True
            ' The resave sits between checkout and check-in, so the checked-in file is the one
            ' PowerPoint wrote.
            UpdatePowerpointDocument(JobData.EntityWorkFolderFullName, locApplication)
            JobData.CheckInFile("Property fields updated")
            fileCheckedOutByJob = False
            ' The arguments are ReadOnly false, Untitled false and WithWindow true.
            locDoc = .Presentations.Open(JobData.EntityWorkFolderFullName,
                              Microsoft.Office.Core.MsoTriState.msoFalse,
                              Microsoft.Office.Core.MsoTriState.msoFalse,
                              Microsoft.Office.Core.MsoTriState.msoTrue)
          Else
            locDoc = .Presentations.Open(JobData.EntityWorkFolderFullName,
                              Microsoft.Office.Core.MsoTriState.msoFalse,
                              Microsoft.Office.Core.MsoTriState.msoFalse,
                              Microsoft.Office.Core.MsoTriState.msoTrue)
          End If
        End With

        Dim locFormat As Microsoft.Office.Interop.PowerPoint.PpFixedFormatType = Microsoft.Office.Interop.PowerPoint.PpFixedFormatType.ppFixedFormatTypePDF

        'Export to PDF
        locDoc.ExportAsFixedFormat(TargetFileFullName,
              locFormat,
              Microsoft.Office.Interop.PowerPoint.PpFixedFormatIntent.ppFixedFormatIntentScreen,
              Microsoft.Office.Core.MsoTriState.msoFalse,
              Microsoft.Office.Interop.PowerPoint.PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
              Microsoft.Office.Interop.PowerPoint.PpPrintOutputType.ppPrintOutputSlides,
              Microsoft.Office.Core.MsoTriState.msoFalse,
              Nothing,
              Microsoft.Office.Interop.PowerPoint.PpPrintRangeType.ppPrintAll,
              String.Empty,
              False, True, True, True, False)
        locDoc.Close()

        locApplication.Quit()

      Catch e As System.Exception
        ' A checkout the job made and did not check in is undone.
        If fileCheckedOutByJob Then JobData.UndoCheckOutFile()
        Throw e
      Finally
        ' This runs in Finally, so PowerPoint is stopped even after an exception or an incomplete
        ' Quit.
        ProcessService.KillPowerPoint()
      End Try

    End Sub

    Private Sub UpdatePowerpointDocument(documentFullName As String, app As Microsoft.Office.Interop.PowerPoint.Application)
      ' Attributes are reset to Normal, which clears read-only so that PowerPoint can save the
      ' working copy.
      Zalnomex.Common.Services.FileService.SetFileAttributes(documentFullName, FileAttributes.Normal)
      Dim doc As Microsoft.Office.Interop.PowerPoint.Presentation = app.Presentations.Open(documentFullName, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue)
      ' The shown code makes no content change. The file is only saved and closed again before
      ' check-in.
      doc.Save()
      doc.Close()
    End Sub

  End Class
End Namespace
