' Job-processor services that act on the entity held in JobData and then queue follow-up jobs. The
' pre-process base records a user name from the entity, copies and sets configured properties on
' it, and queues its configured jobs under that name; PreProcess must run before QueueJobAfterJob,
' or QueuedBy is passed as Nothing. The job-group service looks up a configured group by the job's
' JobGroupKey parameter and queues that group's jobs. The attachment service aligns a file's
' revision and lifecycle state with its parent item. Each service reads JobConfiguration as its
' own configuration type by casting the base value.
Imports Autodesk.Connectivity.Explorer.Services
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils

Namespace Services
    Public MustInherit Class JobProcessorPreProcessServiceBase
        Inherits JobProcessorServiceBase

        ''' <summary>
        ''' Holds the user name resolved in PreProcess; it stays Nothing until then.
        ''' </summary>
        Private _QueuedBy As String
        Public Property QueuedBy As String
            Get
                Return _QueuedBy
            End Get
            Set(value As String)
                _QueuedBy = value
            End Set
        End Property

        ''' <summary>
        ''' A configuration object of any other type makes this cast throw InvalidCastException.
        ''' </summary>
        Public Overloads ReadOnly Property JobConfiguration As JobProcessorPreProcessorBase
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorPreProcessorBase)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        ''' <summary>
        ''' QueuedBy is read from the entity as it stands before SetAndCopyProperties replaces
        ''' JobData.Entity.
        ''' </summary>
        Overridable Sub PreProcess()
            QueuedBy = GetQueuedByFromStateChanged()
            SetAndCopyProperties()
        End Sub

        Function GetQueuedByFromStateChanged() As String
            GetQueuedByFromStateChanged = Nothing
            Dim queuedByProperty As PropInst
            ' For the ITEM and CO entity classes the name comes from LastModifiedUserName; any
            ' other class uses CreateUserName.
            Select Case JobData.Entity.EntityClass.ServerId
                Case "ITEM", "CO"
                    queuedByProperty = VaultService.GetPropertyValue(JobData.Entity, "LastModifiedUserName".ToPropertyDefinition.DispName)
                Case Else
                    queuedByProperty = VaultService.GetPropertyValue(JobData.Entity, "CreateUserName".ToPropertyDefinition.DispName)
            End Select

            ' The result stays Nothing when the property or its value is missing, and the later
            ' queue call then receives Nothing as the user.
            If queuedByProperty IsNot Nothing AndAlso queuedByProperty.Val IsNot Nothing Then GetQueuedByFromStateChanged = queuedByProperty.Val.ToString
        End Function

        Sub SetAndCopyProperties()
            ' Starts from the values copied per CopyProperties and appends each fixed
            ' SetProperties pair, so one update carries both kinds.
            Dim dicPropDefWithValues = VaultService.GetCopyProperties(JobData.Entity, JobConfiguration.CopyProperties)
            JobConfiguration.SetProperties.ToList.ForEach(Sub(x) dicPropDefWithValues.Add(x.PropertyDefinition, x.PropertyValue))
            ' Definitions are attached to the entity before values are written, and each step
            ' replaces JobData.Entity with the returned entity so the next step and later callers
            ' work on the updated one.
            JobData.Entity = VaultService.UpdatePropertyDefinitions(JobData.Entity.ToSingleArray, dicPropDefWithValues.Keys.ToArray, AddOrRemove.Add).First
            JobData.Entity = JobData.VaultService.SetPropertyValue(JobData.Entity, dicPropDefWithValues).First
        End Sub

        Sub QueueJobAfterJob()
            ' Queues the configured jobs for this entity only, passing on the current job's
            ' parameters and the user resolved in PreProcess.
            VaultService.QueueJobs(JobData.Entity.ToSingleArray,
                                                        JobConfiguration.Jobs,
                                                        JobData.Job.Params,
                                                        -1, -1, -1, -1,
                                                        QueuedBy)
        End Sub
    End Class


    Public Class JobProcessorQueueJobGroupService
        Inherits JobProcessorServiceBase

        Public Overloads ReadOnly Property JobConfiguration As JobProcessorQueueJobGroup
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorQueueJobGroup)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Sub QueueJobGroups()
            ' The job fails at once when the JobGroupKey parameter is absent; its value must match
            ' a configured group key.
            If Not JobData.Job.Params.Any(Function(x) x.Key = "JobGroupKey") Then Throw New Exception($"No jobparameter with name '{"JobGroupKey"}' in job")
            Dim jobGroupKey = JobData.Job.Params("JobGroupKey")
            Dim jobGroup = ConfigurationService.ActiveiToolsVaultProfile(True).General.JobGroups.FirstOrDefault(Function(x) x.Key = jobGroupKey)
            If jobGroup Is Nothing Then Throw New Exception($"Found no jobgroup with key '{jobGroupKey}' in configured jobgroups")
            ' Unlike QueueJobAfterJob, no queued-by user is passed here; the group's jobs are
            ' queued before the follow-up jobs.
            VaultService.QueueJobs(JobData.Entity, jobGroup.Jobs, JobData.Job.Params, -1, -1, -1, -1, Nothing)
            QueueJobsAfterJob(-1)
        End Sub
    End Class

    Public Class JobProcessorSynchronizeAttachmentWithItemService
        Inherits JobProcessorServiceBase

        Public Overloads ReadOnly Property JobConfiguration As JobProcessorSynchronizeAttachmentWithItem
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorSynchronizeAttachmentWithItem)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            MyBase.New(jobConfiguration, jobData)
        End Sub

        Public Sub SynchronizeAttachmentWithItem()
            ' The parent item found from the job is the single source for both the revision and
            ' the state copied to the file.
            Dim item = VaultService.GetParentItemByJob(JobData.Job, True).ToItemRevision
            If JobConfiguration.SynchronizeRevision Then
                Dim rvwFromItem = VaultService.GetPropertyValue(item, "RevisionDefinition".ToPropertyDefinition.DispName).Val
                ' The revision changes only when the labels differ: an item at B with the file at
                ' A moves the file to B under the item's revision definition, while equal labels
                ' leave the file as is.
                If item.Revision <> JobData.Entity.ToFileIteration.RevisionInfo.RevisionLabel Then
                    JobData.Entity = VaultService.UpdateRevision(JobData.Entity.ToSingleArray, rvwFromItem.ToString, item.Revision, $"Updated to same revision ({item.Revision}) as parent item {item.ItemNumber}.").First
                End If
            End If
            If JobConfiguration.SynchronizeState Then
                Dim stateFromItem = VaultService.GetPropertyValue(item, "State".ToPropertyDefinition.DispName).Val
                ' An empty item state, or one already equal to the file's state, skips the update;
                ' the file keeps its own lifecycle definition id.
                If Not String.IsNullOrEmpty(stateFromItem) AndAlso stateFromItem <> JobData.Entity.ToFileIteration.LifecycleInfo.StateName Then
                    JobData.Entity = VaultService.UpdateLifeCycleState(JobData.Entity.ToSingleArray,
                                                                       JobData.Entity.ToFileIteration.LifecycleInfo.DefinitionId,
                                                                       stateFromItem.ToString,
                                                                        $"Updated to same state ({stateFromItem}) as parent item {item.ItemNumber}.").First
                End If
            End If
            ' Reached only when both optional updates finished, since an exception above leaves
            ' the method first.
            QueueJobsAfterJob(-1)
        End Sub
    End Class
End Namespace
