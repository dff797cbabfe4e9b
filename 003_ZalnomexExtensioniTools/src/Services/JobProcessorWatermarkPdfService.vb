' Adds a watermark to the job's PDF in Vault, using data from the single parent file it belongs
' to. The parent comes from a ParentFileId job parameter when present; otherwise it is found among
' the PDF's parents. The PDF is checked out, downloaded, watermarked in place and checked back in,
' and then follow-up jobs are queued. If any step in that sequence fails, the Catch block undoes a
' checkout that is still open and rethrows.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils


Namespace Services

    Public Class JobProcessorWatermarkPdfService
        Inherits JobProcessorServiceBase

        Public ReadOnly Property JobConfiguration() As JobProcessorWatermarkPdf
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorWatermarkPdf)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)

        End Sub

        Public Sub WatermarkPdf()
            Dim parentVaultFiles As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration) = Enumerable.Empty(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)()
            ' FirstOrDefault gives a pair with a Nothing key when the parameter is missing, which
            ' the test below relies on.
            Dim parentId = JobData.Job.Params.FirstOrDefault(Function(x) x.Key = "ParentFileId")
            If parentId.Key IsNot Nothing Then
                'direct job from other parent file
                parentVaultFiles = JobData.VaultService.Connection.WebServiceManager.DocumentService.GetFileById(CLng(parentId.Value)).ToFileIteration.ToSingleArray

            Else
                'queue job after
                parentVaultFiles = JobData.VaultService.GetFileParents(JobData.Entity.EntityIterationId.ToSingleArray(), True, True, Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Actual)
            End If
            ' Exactly one parent is required; zero or several abort the job before any checkout.
            If parentVaultFiles.Any = False Then Throw New Exception($"Found no parent for {JobData.Entity.EntityName}")
            If parentVaultFiles.Count > 1 Then Throw New Exception($"Found many parents for {JobData.Entity.EntityName}")

            ' The job must do its own checkout, so a file already checked out stops it here.
            If JobData.Entity.ToFileIteration.IsCheckedOut Then Throw New Exception("File checked out, watermark job need to be able to check out and in pdf for watermarking, job aborted")

            Try

                ' JobData.Entity is replaced with the checked-out iteration, which the Catch block
                ' later tests.
                JobData.Entity = JobData.VaultService.Connection.WebServiceManager.DocumentService.CheckoutFile(JobData.Entity.EntityIterationId, Nothing, Environment.MachineName, JobData.VaultService.WorkFolder, "check out for pdf watermark via jobprocessor", Nothing).ToFileIteration

                Dim downloadResult = JobData.VaultService.DownloadFilesToTempProgress({JobData.Entity}.ToArray(), False, Nothing).FileResults.First()
                System.IO.File.SetAttributes(downloadResult.LocalPath.FullPath, IO.FileAttributes.Normal)

                ' Input and output are the same path, so the downloaded file is overwritten with
                ' the watermarked PDF.
                PdfService.WriteToPdf(downloadResult.LocalPath.FullPath, downloadResult.LocalPath.FullPath, parentVaultFiles.First, JobConfiguration.Watermark)

                ' Checks in the edited local file, keeping the downloaded file's classification
                ' and hidden state.
                JobData.Entity = JobData.VaultService.Connection.FileManager.CheckinFile(downloadResult.File, "updated by jobprocessor, added watermark", False, Nothing, Nothing, False, Nothing, downloadResult.File.FileClassification, downloadResult.File.IsHidden, downloadResult.LocalPath.FullPath.ToFilePathAbsolute)

                'cleanup unneeded file after checkin
                FileService.DeleteFile(downloadResult.LocalPath.FullPath)

                ' Follow-up jobs are queued only after a successful check-in.
                QueueJobsAfterJob(-1)

            Catch ex As Exception
                ' Undoes only when the current entity is still checked out, e.g. when the failure
                ' came after checkout but before check-in.
                If JobData.Entity.ToFileIteration.IsCheckedOut Then
                    JobData.Entity = JobData.VaultService.Connection.FileManager.UndoCheckoutFile(JobData.Entity.ToFileIteration, Nothing)
                End If
                Throw ex
            End Try


        End Sub

    End Class

End Namespace
