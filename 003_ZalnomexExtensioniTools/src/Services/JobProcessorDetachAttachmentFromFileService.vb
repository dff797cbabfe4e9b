' Detaches from the job's file every attachment that meets the configured attachment conditions,
' then queues the follow-up jobs. The attachments of the single job entity are read and filtered
' through ValidateConditions and ToConditionMetEntities. Only the entities that pass are sent to
' UpdateFileAttachments in Detach mode.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Constants
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Utils


Namespace Services
Public Class JobProcessorDetachAttachmentFromFileService
    Inherits JobProcessorServiceBase

    ''' <summary>
    ''' Gives the base configuration back as this job's configuration type, so that
    ''' AttachmentConditionLists can be read.
    ''' </summary>
    Public Shadows ReadOnly Property JobConfiguration As JobProcessorDetachAttachmentFromFile
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property

    Sub New(jobConfiguration As Object, jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub

    Public Sub DetachAttachmentFromFile()
        Dim attachments = VaultService.GetFileAttachments(JobData.Entity.ToSingleArray(), True).ToList()
        If Not attachments.IsNullOrEmpty() Then
            Dim entitiesToUpdate As IEnumerable(Of IEntity) = VaultService.ValidateConditions(attachments, JobConfiguration.AttachmentConditionLists).ToConditionMetEntities()
            If Not entitiesToUpdate.IsNullOrEmpty() Then
                ' The update returns an entity, which replaces JobData.Entity, so anything that
                ' reads it afterwards sees the entity as it is after the detach.
                JobData.Entity = VaultService.UpdateFileAttachments(JobData.Entity, entitiesToUpdate, AttachDetach.Detach)
            End If
        End If
        ' Runs on every path, including when the file has no attachments or none meet the
        ' conditions.
        QueueJobsAfterJob()
    End Sub
End Class
End Namespace
