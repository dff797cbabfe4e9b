' Applies the configured category, lifecycle state and revision to the Vault item behind the job.
' For a file job the item is the first one linked to the file iteration, and for an item job it is
' the job's own item revision. Each change runs only when its definition setting is not blank.
' Each change is applied to the revision returned by the previous one, so the order category,
' lifecycle, revision holds. For item jobs the job entity is replaced by the final revision before
' follow-on jobs are queued, so those jobs see the updated item.
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Autodesk.Connectivity.WebServices
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Services
    Public Class JobProcessorItemUpdateDefinitionService
        Inherits JobProcessorServiceBase

        Public Sub New(ByVal jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorItemUpdateDefinition
            Get
                Return MyBase.JobConfiguration
            End Get
        End Property

        Public Sub UpdateItemDefinition()
            Dim itemRevision As VDF.Vault.Currency.Entities.ItemRevision

            ' Entity classes other than FILE and ITEM leave the revision unassigned.
            Select Case JobData.Entity.EntityClass.ServerId
                Case "FILE"
                    Dim item As Item = VaultService.Connection.WebServiceManager.ItemService.
                                                     GetItemsByFileId(JobData.Entity.EntityIterationId).First
                    itemRevision = item.ToItemRevision

                Case "ITEM"
                    itemRevision = JobData.Entity
            End Select

            ' Each update returns the changed revision, and the next step uses it rather than the
            ' original.
            If Not String.IsNullOrWhiteSpace(JobConfiguration.Category) Then _
                itemRevision =
                VaultService.UpdateCategory(itemRevision.ToSingleArray(), JobConfiguration.Category).First

            If Not String.IsNullOrWhiteSpace(JobConfiguration.LifeCycleDefinition) Then _
                itemRevision =
                VaultService.UpdateLifeCycleState(itemRevision.ToSingleArray(), JobConfiguration.LifeCycleDefinition,
                                                  JobConfiguration.LifeCycleState, Nothing).First

            If Not String.IsNullOrWhiteSpace(JobConfiguration.RevisionDefinition) Then _
                itemRevision =
                    VaultService.UpdateRevision(itemRevision.ToSingleArray(), JobConfiguration.RevisionDefinition,
                                                JobConfiguration.Revision, Nothing).First

            ' File jobs keep the file as their entity, and only item jobs are moved on to the new
            ' item revision.
            Select Case JobData.Entity.EntityClass.ServerId
                Case "ITEM"
                    JobData.Entity = itemRevision
            End Select

            MyBase.QueueJobsAfterJob(-1)
        End Sub
    End Class
End Namespace
