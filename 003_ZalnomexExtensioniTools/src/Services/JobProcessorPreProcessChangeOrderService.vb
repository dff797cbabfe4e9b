' Queues configured follow-up jobs for the items and files attached to the change order being
' processed. After the base pre-processing, each entity kind is handled the same way. The change
' order service returns the associations for the change order's iteration id, and their entity ids
' are collected and resolved to entities. The configured jobs are then queued with the change
' order id in the sixth argument slot. QueueJobAfterJob runs last.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services
Public Class JobProcessorPreProcessChangeOrderService : Inherits JobProcessorPreProcessServiceBase
    Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorPreProcessorChangeOrder
        Get
            ' The cast throws InvalidCastException when the base holds a configuration of another
            ' type.
            Return CType(MyBase.JobConfiguration, JobProcessorPreProcessorChangeOrder)
        End Get
    End Property

    Public Overrides Sub PreProcess()
        MyBase.PreProcess()

        ' Associations are fetched only when item jobs are configured, which saves a web call
        ' otherwise.
        If JobConfiguration.ItemJobs.Any Then
            Dim itemIds As New List(Of Long)
            Dim itemChangeOrders = VaultService.Connection.WebServiceManager.ChangeOrderService.GetAssociationsByChangeOrderIDs(JobData.Entity.EntityIterationId.ToSingleArray, "ITEM")
            ' A Nothing result counts as having no associations, so itemIds stays empty.
            If itemChangeOrders IsNot Nothing Then
                For Each coAssoc In itemChangeOrders
                    itemIds.AddRange(coAssoc.EntIdArray)
                Next
            End If

            ' Queueing is skipped when the change order has no associated items.
            If itemIds.Any Then
                Dim items = VaultService.Connection.WebServiceManager.ItemService.GetItemsByIds(itemIds.ToArray).ToLatestItemRevisions
                VaultService.QueueJobs(items, JobConfiguration.ItemJobs, JobData.Job.Params, -1, -1, JobData.Entity.EntityIterationId, -1, QueuedBy)
            End If
        End If

        If JobConfiguration.FileJobs.Any Then
            Dim fileChangeOrders = VaultService.Connection.WebServiceManager.ChangeOrderService.GetAssociationsByChangeOrderIDs(JobData.Entity.EntityIterationId.ToSingleArray, "FILE")
            Dim fileIds As New List(Of Long)
            If fileChangeOrders IsNot Nothing Then
                For Each coAssoc In fileChangeOrders
                    fileIds.AddRange(coAssoc.EntIdArray)
                Next
            End If

            If fileIds.Any Then
                Dim files = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(fileIds.ToArray).ToArray.ToFileIterations
                VaultService.QueueJobs(files, JobConfiguration.FileJobs, JobData.Job.Params, -1, -1, JobData.Entity.EntityIterationId, -1, QueuedBy)
            End If
        End If

        ' This runs even when neither kind of job was queued.
        QueueJobAfterJob()
    End Sub
End Class
End Namespace
