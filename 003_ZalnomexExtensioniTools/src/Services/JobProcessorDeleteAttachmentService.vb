Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils

Namespace Services
    ''' <summary>
    ''' Deletes the attachments of the job's file or item that meet the configured conditions: in
    ''' the vault (detached from the entity, then deleted) and/or their copies in a folder on disc.
    ''' </summary>
    Public Class JobProcessorDeleteAttachmentService
        Inherits JobProcessorServiceBase

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorDeleteAttachment
            Get
                Return MyBase.JobConfiguration
            End Get
        End Property

        Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        ''' <summary>
        ''' The disc folder is checked first, so a job whose folder is missing changes nothing. The
        ''' vault is changed before the disc, so copies stay when the vault refuses. Follow-up jobs
        ''' are queued even when nothing matched.
        ''' </summary>
        Public Sub DeleteAttachments()
            If JobConfiguration.DeleteOnDisc AndAlso Not IO.Directory.Exists(JobConfiguration.TargetPath) Then
                Throw New Exception($"Folder to delete attachments on disc not found: {JobConfiguration.TargetPath}")
            End If

            Dim attachments As List(Of FileIteration)
            Select Case JobData.Entity.EntityClass.ServerId
                Case "FILE"
                    attachments = VaultService.GetFileAttachments(JobData.Entity.ToSingleArray(), True).ToList()
                Case "ITEM"
                    attachments = VaultService.GetItemAttachments(JobData.Entity.ToSingleArray()).OfType(Of FileIteration)().ToList()
                Case Else
                    Throw New Exception($"Only attachments of files and items can be deleted, not of {JobData.Entity.EntityClass.ServerId}")
            End Select

            Dim attachmentsToDelete As New List(Of IEntity)
            If attachments.Any Then
                attachmentsToDelete.AddRange(VaultService.ValidateConditions(attachments, JobConfiguration.AttachmentConditionLists).ToConditionMetEntities())
            End If

            If attachmentsToDelete.Any Then
                If JobConfiguration.DeleteInVault Then
                    ' A file that is still attached cannot be deleted, so the entity lets go of it
                    ' first; the updated entity replaces JobData.Entity for the follow-up jobs.
                    If JobData.Entity.EntityClass.ServerId = "FILE" Then
                        JobData.Entity = VaultService.UpdateFileAttachments(JobData.Entity, attachmentsToDelete, AttachDetach.Detach)
                    Else
                        JobData.Entity = VaultService.UpdateItemAttachments(JobData.Entity, attachmentsToDelete, AttachDetach.Detach, False)
                    End If
                    VaultService.DeleteEntitiesUnconditionally(attachmentsToDelete)
                End If
                If JobConfiguration.DeleteOnDisc Then DeleteCopiesOnDisc(attachmentsToDelete)
            End If

            QueueJobsAfterJob()
        End Sub

        ''' <summary>
        ''' Deletes in the target folder the files named like each attachment with each configured
        ''' extension: attachment "A.pdf" with extensions "pdf" and "dxf" deletes "A.pdf" and
        ''' "A.dxf". Files that are not there are passed over.
        ''' </summary>
        Private Sub DeleteCopiesOnDisc(attachments As IEnumerable(Of IEntity))
            For Each attachment In attachments
                Dim baseName = IO.Path.GetFileNameWithoutExtension(attachment.EntityName)
                For Each fileExtension In JobConfiguration.DeleteOnDiscFileExtensions
                    FileService.DeleteFile(IO.Path.Combine(JobConfiguration.TargetPath, $"{baseName}.{fileExtension.Extension.Trim().TrimStart("."c)}"))
                Next
            Next
        End Sub

    End Class
End Namespace
