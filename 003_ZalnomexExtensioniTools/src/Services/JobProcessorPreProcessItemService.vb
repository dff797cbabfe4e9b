' Pre-processing for items, plus a shared item/file base, gated by the state the entity held
' before its latest state change. The base finds that earlier iteration in the entity's history
' and checks it against configured previous-state conditions. The item service then runs the
' inherited property copy, synchronizes properties in both directions between the item and its
' latest files, optionally re-syncs file properties and updates the item, queues per-file jobs and
' finally its own follow-up jobs. JobData.Entity is replaced after each write, so every later step
' works on the newest item iteration.
Imports System.ComponentModel
Imports Autodesk.Connectivity.Explorer.Services
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils

Namespace Services

    Public Class JobProcessorPreProcessItemFileServiceBase

        Inherits JobProcessorPreProcessServiceBase

        Public Overloads ReadOnly Property JobConfiguration As JobProcessorPreProcessorItemFileBase
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorPreProcessorItemFileBase)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        ''' <summary>
        ''' Walks the history in reversed order and returns the first entry whose state differs from
        ''' the current one; entity classes other than FILE and ITEM, or a history in which every
        ''' entry has the current state, give Nothing.
        ''' </summary>
        Private Function GetPreviousStateEntity() As IEntity

            Dim previousStateEntity As IEntity
            Select Case JobData.Entity.EntityClass.ServerId
                Case "FILE"
                    Dim fileHistory = VaultService.Connection.WebServiceManager.DocumentService.GetFilesByHistoryType(JobData.Entity.EntityIterationId.ToSingleArray, 0)
                    Dim currentfileIteration = JobData.Entity.ToFileIteration
                    Dim prevfile As Autodesk.Connectivity.WebServices.File
                    For Each prevfile In fileHistory.First.Files?.Reverse
                        ' For a history listed as Work, Review, Released with current state
                        ' Released, the reversed walk skips Released and returns the Review
                        ' iteration.
                        If prevfile.FileLfCyc?.LfCycStateName <> currentfileIteration.LifecycleInfo?.StateName Then
                            previousStateEntity = prevfile.ToFileIteration
                            Exit For
                        End If

                    Next
                Case "ITEM"
                    Dim itemHistory = VaultService.Connection.WebServiceManager.ItemService.GetItemHistoryByItemMasterId(JobData.Entity.EntityMasterId, 0)
                    Dim currentStateRvwProp = VaultService.GetPropertyValue(JobData.Entity.ToItemRevision, "State".ToPropertyDefinition.DispName)
                    ' Item history is compared through the versioned state property read for each
                    ' revision, against the State value of the current revision.
                    Dim stateProp = VaultService.GetPropertyValues(itemHistory.ToItemRevisions, "State(Ver)".ToPropertyDefinition.DispName.ToSingleArray)
                    Dim prevProp As KeyValuePair(Of IEntity, List(Of PropInst))
                    For Each prevProp In stateProp.Reverse
                        ' Only the first value in each revision's list counts; values are compared
                        ' as strings, so a Nothing value differs from a set current state.
                        If prevProp.Value.FirstOrDefault.Val?.ToString <> currentStateRvwProp.Val?.ToString Then
                            previousStateEntity = prevProp.Key.ToItemRevision
                            Exit For
                        End If
                    Next
            End Select

            Return previousStateEntity
        End Function

        ''' <summary>
        ''' With no previous-state conditions configured this always passes; otherwise a missing
        ''' previous entity or a failed condition check returns False.
        ''' </summary>
        Public Function ValidatePreviousState() As Boolean
            If JobConfiguration.PreviousStateConditionLists.Any Then
                Dim previousStateEntity = GetPreviousStateEntity()
                If previousStateEntity Is Nothing Then
                    Return False
                End If
                If Not VaultService.ValidateConditions(previousStateEntity, JobConfiguration.PreviousStateConditionLists) Then
                    Return False
                End If
            End If
            Return True
        End Function
    End Class

    Public Class JobProcessorPreProcessItemService

        Inherits JobProcessorPreProcessItemFileServiceBase

        Public Overloads ReadOnly Property JobConfiguration As JobProcessorPreProcessorItem
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorPreProcessorItem)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Overrides Sub PreProcess()
            ' When the check fails nothing below runs: no QueuedBy, no property copy, no
            ' synchronization and no queued jobs.
            If ValidatePreviousState() Then
                MyBase.PreProcess()

                ' Synchronizations are split by direction once, so the file loop runs item-to-file
                ' first and file-to-item second for each file.
                Dim itemSynchronizationsFileFilter = JobConfiguration.ItemFileSyncronizationConfiguration.
                    ItemFileSyncronizations.Where(Function(x) x.Direction = ItemFileSynchronizationDirection.ItemToFile).ToArray
                Dim itemSynchronizationsItemFilter = JobConfiguration.ItemFileSyncronizationConfiguration.
                    ItemFileSyncronizations.Where(Function(x) x.Direction = ItemFileSynchronizationDirection.FileToItem).ToArray
                If itemSynchronizationsFileFilter.Any OrElse itemSynchronizationsItemFilter.Any Then
                    Dim latestFiles = VaultService.GetItemLatestFiles(JobData.Entity.ToSingleArray)
                    ' Only the item's latest files that meet the synchronization condition lists
                    ' take part.
                    For Each conditionMetEntity In VaultService.ValidateConditions(latestFiles, JobConfiguration.ItemFileSyncronizationConfiguration.ConditionLists).ToConditionMetEntities
                        If itemSynchronizationsFileFilter.Any Then
                            ' The item-to-file result replaces conditionMetEntity, so the
                            ' file-to-item step below reads the file as just written.
                            Try : conditionMetEntity = JobData.VaultService.SynchronizeItemFileProperties(JobData.Entity, conditionMetEntity, itemSynchronizationsFileFilter)
                            Catch ex As Exception
                                ' On failure the file's latest iteration is reloaded and its
                                ' checkout undone, then the exception is rethrown and the job
                                ' fails.
                                conditionMetEntity = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(conditionMetEntity.EntityMasterId).ToFileIteration
                                conditionMetEntity.ToFileIteration.UndoCheckOut
                                Throw ex
                            End Try

                        End If
                        If itemSynchronizationsItemFilter.Any Then
                            ' JobData.Entity is reassigned for each file, so with several matching
                            ' files each sync builds on the item as the previous one left it.
                            JobData.Entity = JobData.VaultService.SynchronizeItemFileProperties(conditionMetEntity, JobData.Entity, itemSynchronizationsItemFilter)
                        End If
                    Next
                End If

                If JobConfiguration.SyncFileProperties Then
                    ' Latest files are fetched again after the synchronizations, and all of them
                    ' are passed on, not only those that met the conditions.
                    For Each conditionMetEntity In VaultService.GetItemLatestFiles(JobData.Entity.ToSingleArray)
                        JobProcessorPreProcessFileService.SynchronizeProperties(conditionMetEntity, JobData.Context)
                    Next
                End If

                If JobConfiguration.UpdateItem Then
                    Dim item = JobData.Entity.ToItemRevision
                    JobData.Entity = VaultService.UpdateItem(item).ToItemRevision
                End If

                If JobConfiguration.FileJobs.Any Then
                    Dim latestFiles = JobData.VaultService.GetItemLatestFiles(JobData.Entity.ToSingleArray)
                    ' The item's iteration id goes along with the file jobs, and the file list is
                    ' re-read after a possible UpdateItem.
                    VaultService.QueueJobs(latestFiles, JobConfiguration.FileJobs, JobData.Job.Params, JobData.Entity.EntityIterationId, -1, -1, -1, QueuedBy)
                End If

                ' Queued last, with the QueuedBy set in MyBase.PreProcess, so follow-up jobs are
                ' queued only after all the item work above has succeeded.
                QueueJobAfterJob()
            End If
        End Sub
    End Class
End Namespace
