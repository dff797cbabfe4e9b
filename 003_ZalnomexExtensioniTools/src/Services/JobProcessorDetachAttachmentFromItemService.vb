' Detaches from the job's item every file attachment that meets the configured attachment
' conditions, then queues the follow-up jobs. The item's attachments are filtered to file
' iterations and checked with ValidateConditions and ToConditionMetEntities. Only the passing
' entities go to UpdateItemAttachments in Detach mode, with False passed as given.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Utils

Namespace Services
Public Class JobProcessorDetachAttachmentFromItemService
    Inherits JobProcessorServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorDetachAttachmentFromItem
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property

    Sub New(jobConfiguration As Object, jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub

    Public Sub DetachAttachmentFromItem()
        ' OfType drops any attachment that is not a FileIteration, so only file attachments are
        ' tested against the conditions.
        Dim attachments = VaultService.GetItemAttachments(JobData.Entity.ToSingleArray()).OfType(Of FileIteration)().ToList()
        If Not attachments.IsNullOrEmpty() Then
            Dim entitiesToUpdate As IEnumerable(Of IEntity) = VaultService.ValidateConditions(attachments, JobConfiguration.AttachmentConditionLists).ToConditionMetEntities()
            If Not entitiesToUpdate.IsNullOrEmpty() Then
                ' JobData.Entity is replaced by the entity the update returns, so later code works
                ' with the updated item.
                JobData.Entity = VaultService.UpdateItemAttachments(JobData.Entity, entitiesToUpdate, AttachDetach.Detach, False)
            End If
        End If
        ' As in the file variant, follow-up jobs are queued even when nothing was detached.
        QueueJobsAfterJob()
    End Sub
End Class
End Namespace
