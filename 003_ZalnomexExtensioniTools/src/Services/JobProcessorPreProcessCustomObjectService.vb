' Queues the configured jobs for every entity linked to the custom object being processed. Each
' linked entity gets its own QueueJobs call, and QueueJobAfterJob runs afterwards.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace Services
Public Class JobProcessorPreProcessCustomObjectService : Inherits JobProcessorPreProcessServiceBase
    Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorPreProcessorCustomObject
        Get
            Return CType(MyBase.JobConfiguration, JobProcessorPreProcessorCustomObject)
        End Get
    End Property

    Public Overrides Sub PreProcess()
        MyBase.PreProcess()

        Dim linkedEntities = VaultService.GetLinkedEntities(JobData.Entity)
        For Each linkedEntity In linkedEntities
            ' The custom object's iteration id goes in the seventh argument slot. The change order
            ' service uses the sixth.
            VaultService.QueueJobs(linkedEntity.ToSingleArray, JobConfiguration.LinkedEntitiesJobs, JobData.Job.Params, -1, -1, -1, JobData.Entity.EntityIterationId, QueuedBy)
        Next
        
        QueueJobAfterJob()
    End Sub
End Class
End Namespace
