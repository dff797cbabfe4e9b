' Runs the Vault item update on the item tied to the job and then queues follow-on jobs. An item
' job updates its own item by iteration id. Any other job must carry a "ParentItemId" parameter
' naming the item; a blank value aborts the job. In that case the job entity is replaced by the
' updated item revision, so later jobs act on the item, not on the original entity.
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Autodesk.Connectivity.WebServices
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Services
    Public Class JobProcessorItemUpdateService
        Inherits JobProcessorServiceBase

        Public Sub New(ByVal jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorItemUpdate
            Get
                Return MyBase.JobConfiguration
            End Get
        End Property

        Public Sub UpdateItem()
            Select Case JobData.Entity.EntityClass.ServerId
                Case "ITEM"
                    Dim item As Item = VaultService.Connection.WebServiceManager.ItemService.GetItemsByIds(
                        JobData.Entity.EntityIterationId.ToSingleArray).First

                    VaultService.UpdateItem(item)

                Case Else
                    ' Takes the first parameter with this key; only its value is checked, and it
                    ' is converted to a Long id below.
                    Dim parentItemId = JobData.Job.Params.FirstOrDefault(Function(x) x.Key = "ParentItemId").Value
                    If String.IsNullOrWhiteSpace(parentItemId) Then _
                        Throw New Exception("Failed to get item id, job do not derive from item")

                    Dim item As Item = VaultService.Connection.WebServiceManager.ItemService.GetItemsByIds(
                        {CLng(parentItemId)}).First

                    JobData.Entity = VaultService.UpdateItem(item).ToItemRevision
            End Select

            MyBase.QueueJobsAfterJob(-1)
        End Sub
    End Class
End Namespace
