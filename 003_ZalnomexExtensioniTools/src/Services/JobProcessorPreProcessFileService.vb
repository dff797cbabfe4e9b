' Runs the pre-processing step of a Vault file job and rolls the file back if any step fails.
' PreProcess first checks the file's parent folder chain against the configured conditions and
' then checks the previous state. It then runs the base preprocessing, optionally synchronizes
' properties and updates the revision table, and finally queues the follow-up job. Property
' synchronization checks out the tip version, writes the pending component properties into a copy
' of the file bytes through the filestore, and checks the result back in. Property definitions are
' cached in shared state for all instances.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Namespace Services
Public Class JobProcessorPreProcessFileService
    Inherits JobProcessorPreProcessItemFileServiceBase

#Region "Properties"

    ''' <summary>
    ''' Shadows the base property so callers get the file-specific configuration type; the value
    ''' itself still comes from the base class.
    ''' </summary>
    Public Shadows ReadOnly Property JobConfiguration As JobProcessorPreProcessorFile
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Main constructor.
    ''' </summary>
    ''' <param name="jobConfiguration">The configuration assigned to this job processor, usually stored in the Vault database.</param>
    ''' <param name="jobData">The data for the job.</param>
    Public Sub New(
        ByVal jobConfiguration As Object,
        ByVal jobData As JobData)

        MyBase.New(jobConfiguration, jobData)
    End Sub

#End Region

#Region "Callback"

    ''' <summary>
    ''' The two validations return quietly without doing any work. The later steps run in a fixed
    ''' order, each against the entity left behind by the step before.
    ''' </summary>
    Public Overrides Sub PreProcess()
        Try
            If Not ValidateParentFolderConditions() Then Exit Sub
            If Not ValidatePreviousState() Then Exit Sub

            'Perform preprocessing and rollback upon failure.
            MyBase.PreProcess()

            ' Entity is passed ByRef, so each step can replace it with the new iteration it
            ' created.
            If JobConfiguration.SyncProperties Then SynchronizeProperties(JobData.Entity, JobData.Context)
            If JobConfiguration.UpdateRevisionTable Then UpdateRevisionTable(JobData.Entity, JobData.Context)
            QueueJobAfterJob()

        Catch ex As Exception
            ' The latest iteration is reloaded by master id, because earlier steps may have left
            ' JobData.Entity pointing at an older version before the checkout is undone.
            JobData.Entity = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(JobData.Entity.EntityMasterId).ToFileIteration()
            JobData.UndoCheckOutFile()
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no condition lists are configured. Otherwise it checks every folder in the
    ''' path of the file's folder, and returns False when that path cannot be resolved. For example,
    ''' with three folders in the path and two meeting the conditions, AllMet fails while AnyMet
    ''' passes.
    ''' </summary>
    Public Function ValidateParentFolderConditions() As Boolean
        If JobConfiguration.ParentFolderCondition.ConditionLists.Any Then
            Dim parentFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(JobData.Entity.ToFileIteration.FolderId)
            Dim foldersInPath = VaultService.GetFoldersInPath(parentFolder, False)
            If foldersInPath.IsNullOrEmpty Then Return False

            Dim validatedFolders = VaultService.ValidateConditions(foldersInPath, JobConfiguration.ParentFolderCondition.ConditionLists).ToConditionMetEntities()
            Select Case JobConfiguration.ParentFolderCondition.FolderValidation
                Case AllOrAny.AllMet
                    If validatedFolders.Count <> foldersInPath.Count() Then
                        Return False
                    End If
                Case AllOrAny.AnyMet
                    If Not validatedFolders.Any Then
                        Return False
                    End If
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the job and handler assemblies from the entry assembly's directory, builds the sync
    ''' job by reflection, and runs it through the handler.
    ''' </summary>
    Public Shared Sub SynchronizePropertiesPre2023(ByRef entity As IEntity, ByRef context As IJobProcessorServices)
        Try
            Dim directory = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
            Dim jobFullPath = Path.Combine(directory, "Connectivity.Services.Job.dll")
            If Not IO.File.Exists(jobFullPath) Then Throw New Exception($"Failed sync properties, file not found: {jobFullPath}")

            Dim jobAssembly = Assembly.LoadFile(jobFullPath)

            ' The constructor arguments are the vault, iteration id, file name and a False flag,
            ' in that order.
            Dim objectJob = jobAssembly.CreateInstance("Connectivity.Services.Job.SyncPropertiesJob", False, BindingFlags.Default, Nothing, {VaultService.Instance.Connection.Vault, entity.EntityIterationId, entity.EntityName, False}, Nothing, Nothing)

            Dim jarAssembly = Assembly.LoadFrom(Path.Combine(directory, "Connectivity.Explorer.JobHandlerSyncProperties.dll"))
            Dim objectJarHandler = jarAssembly.CreateInstance("Connectivity.Explorer.JobHandler.SyncProperties.ExtHandlerSyncPropertiesJobHandler")

            CType(objectJarHandler, IJobHandler).Execute(context, CType(objectJob, IJob))
            ' The handler produces a new version, so the entity is refreshed to the latest
            ' iteration by master id.
            entity = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(entity.EntityMasterId).ToFileIteration()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same reflection pattern as the pre-2023 sync, but uses the revision block job
    ''' and handler. Here the argument order is vault, iteration id, False, Nothing, file name.
    ''' </summary>
    Public Shared Sub UpdateRevisionTable(ByRef entity As IEntity, ByRef context As IJobProcessorServices)
        Dim directory = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
        Dim jobFullPath = Path.Combine(directory, "Connectivity.Services.Job.dll")
        If Not IO.File.Exists(jobFullPath) Then Throw New Exception($"Failed update revision table, file not found: {jobFullPath}")

        Dim jobAssembly = Assembly.LoadFile(jobFullPath)

        Dim objectJob = jobAssembly.CreateInstance("Connectivity.Services.Job.UpdateRevisionBlockJob", False, BindingFlags.Default, Nothing, {VaultService.Instance.Connection.Vault, entity.EntityIterationId, False, Nothing, entity.EntityName}, Nothing, Nothing)

        Dim jarAssembly = Assembly.LoadFrom(Path.Combine(directory, "Connectivity.Explorer.JobHandlerUpdateRevisionBlock.dll"))
        Dim objectJarHandler = jarAssembly.CreateInstance("Connectivity.Explorer.JobHandlerUpdateRevisionBlock.UpdateRevisionBlockJobHandler")

        CType(objectJarHandler, IJobHandler).Execute(context, CType(objectJob, IJob))
        entity = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(entity.EntityMasterId).ToFileIteration()
    End Sub

    Private Shared Property _propDefinitionsByEntityClassAndId As Dictionary(Of String, Dictionary(Of Long, PropDef))
    ''' <summary>
    ''' Built lazily on the first access and then shared by every instance: entity class ("FILE",
    ''' "ITEM") maps to a definition id, which maps to its PropDef. ToDictionary throws if a class
    ''' returns duplicate ids.
    ''' </summary>
    Private Shared ReadOnly Property PropDefinitionsByEntityClassAndId As Dictionary(Of String, Dictionary(Of Long, PropDef))
        Get
            If _propDefinitionsByEntityClassAndId Is Nothing Then
                _propDefinitionsByEntityClassAndId = New Dictionary(Of String, Dictionary(Of Long, PropDef))

                Dim entityClassIds = New String() {"FILE", "ITEM"}
                For Each entityClassId In entityClassIds
                    _propDefinitionsByEntityClassAndId.Add(entityClassId, VaultService.Instance.PropertyDefinitions(entityClassId).ToDictionary(Function(pd) pd.Id))
                Next
            End If
            Return _propDefinitionsByEntityClassAndId
        End Get
    End Property

    ''' <summary>
    ''' Casts the entity to FileIteration, so it must be a file. The write results and cloaked
    ''' classes are discarded, and force stays False.
    ''' </summary>
    Public Shared Sub SynchronizeProperties(ByRef entity As IEntity, ByRef context As IJobProcessorServices)
        entity = SynchronizeProperties(CType(entity, FileIteration), "Synchronized properties", True, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the file unchanged when there is nothing to sync. Otherwise it returns the new
    ''' checked-in iteration, or the undone checkout when it bails out. The out parameters are reset
    ''' first so that early returns leave them Nothing.
    ''' </summary>
    Private Shared Function SynchronizeProperties(ByVal file As FileIteration, ByVal comment As String, ByVal allowSync As Boolean, ByRef writeResults As PropWriteResults, ByRef cloakedEntityClasses() As String, Optional ByVal force As Boolean = False) As FileIteration
        writeResults = Nothing
        cloakedEntityClasses = Nothing

        ' Only the tip can be synced: the latest id for this iteration must equal the iteration's
        ' own id.
        If VaultService.Instance.Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds(file.EntityIterationId.ToSingleArray()).First() <> file.EntityIterationId Then Throw New Exception("Synchronize properties not allowed for none tip versions")

        ' Unless forced, the file is skipped when its compliance failures carry no equivalence
        ' failures. Null arrays count as 0, so failures with 0 and 3 entries sum to 3 and the sync
        ' proceeds.
        If force = False Then
            Dim propComp = VaultService.Instance.Connection.WebServiceManager.PropertyService.GetPropertyComplianceFailuresByEntityIds("FILE", New Long() {file.EntityIterationId}, True)
            If propComp Is Nothing OrElse propComp.Sum(Function(cf As PropCompFail) As Integer
                                                           Return If(cf.PropEquivFailArray IsNot Nothing, cf.PropEquivFailArray.Length(), 0)
                                                       End Function) = 0 Then
                Return file
            End If
        End If

        'checkout the file and get the file bytes
        Dim fileBin As ByteArray
        ' The checkout returns the current bytes in fileBin, which are then reused both for
        ' CopyFile and for every undo.
        file = VaultService.Instance.Connection.WebServiceManager.DocumentService.CheckoutFile(file.EntityIterationId, CheckoutFileOptions.None, Environment.MachineName, String.Empty, comment, fileBin).ToFileIteration()

        Try
            'get the compprops
            Dim compProps() As CompProp = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetComponentProperties(file.EntityIterationId, Nothing)

            'if the comp definitions no longer exist, then undo the checkout...add detailError
            Dim cloakedProps = compProps.Where(Function(p As CompProp) p.PropDefId < 0L)
            ' Cloaked definitions have negative ids. Their entity classes go back to the caller,
            ' and any cloaked property aborts the sync and undoes the checkout.
            cloakedEntityClasses = cloakedProps.[Select](Function(p As CompProp) p.EntClassId).ToArray()
            If cloakedEntityClasses IsNot Nothing AndAlso cloakedEntityClasses.Length > 0 Then
                file = VaultService.Instance.Connection.WebServiceManager.DocumentService.UndoCheckoutFile(file.EntityMasterId, fileBin).ToFileIteration
                Return file
            End If

            ' Keeps only positive ids, so id 0 is also dropped. An empty result means there is
            ' nothing to write.
            compProps = compProps.Where(Function(p) p.PropDefId > 0L).ToArray()
            If compProps Is Nothing OrElse compProps.Length = 0 Then
                file = VaultService.Instance.Connection.WebServiceManager.DocumentService.UndoCheckoutFile(file.EntityMasterId, fileBin).ToFileIteration
                Return file
            End If

            'set the properties on the file
            Dim req() As PropWriteReq = compProps.[Select](Function(p) New PropWriteReq() With {.Moniker = p.Moniker, .CanCreate = p.CreateNew, .Val = ConvertInvariantStringToObject(CStr(p.Val), PropDefinitionsByEntityClassAndId(p.EntClassId)(p.PropDefId).Typ)}).ToArray()

            ' Each request's value is converted from its invariant string by looking up the
            ' definition type in the cache. An entity class other than FILE or ITEM would throw
            ' KeyNotFoundException.
            Dim requests As New PropWriteRequests()
            requests.Requests = req

            'copy the file back into the filestore
            Dim ext As String = Path.GetExtension(file.EntityName)
            ' Strips the leading dot and lowercases the extension, so ".IPT" becomes "ipt". A lone
            ' "." is left as it is.
            If (ext IsNot Nothing) AndAlso (ext.Length > 1) Then
                ext = ext.Substring(1, ext.Length() - 1).ToLower()
            End If
            ' The properties are written into a copy of the checked-out bytes, and writeResults
            ' receives the per-property outcome.
            Dim bytes As Byte() = VaultService.Instance.Connection.WebServiceManager.FilestoreService.CopyFile(fileBin.Bytes, ext, allowSync, requests, writeResults)

            'build up the file associations for the file, so we don't lose the attachments when we checkin the file.
            Dim assocAry As FileAssocLite() = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFileAssociationLitesByIds(New Long() {file.EntityIterationId}, FileAssocAlg.None, FileAssociationTypeEnum.None, False, FileAssociationTypeEnum.All, False, True, False, True)

            ' The existing associations are copied into check-in parameters, so the new version
            ' keeps its references. The check-in then uploads the rewritten bytes.
            Dim faParams As FileAssocParam() = assocAry.[Select](Function(a) New FileAssocParam() With {.Typ = a.Typ, .CldFileId = a.CldFileId, .Source = a.Source, .RefId = a.RefId, .ExpectedVaultPath = a.ExpectedVaultPath}).ToArray()
            'checkin the file using the original file bytes
            file = VaultService.Instance.Connection.WebServiceManager.DocumentService.CheckinUploadedFile(file.EntityMasterId, comment, False, DateTime.Now, faParams, Nothing, True, file.EntityName, file.FileClassification, file.IsHidden, New ByteArray() With {.Bytes = bytes}).ToFileIteration()
        Finally
            ' Runs after success or an exception. After a successful check-in, or after an
            ' early-return undo, the file is no longer checked out, so this only catches failures
            ' part-way through.
            If file.IsCheckedOut() Then
                'if the file is still checked out, then undo the checkout
                file = VaultService.Instance.Connection.WebServiceManager.DocumentService.UndoCheckoutFile(file.EntityMasterId, fileBin).ToFileIteration
            End If
        End Try
        Return file
    End Function

    ''' <summary>
    ''' Parses values with the invariant culture, so "1.5" becomes 1.5 whatever the machine's
    ''' decimal separator. Dates are converted to local time, Bool accepts "True" or "false"
    ''' case-insensitively, and other types are returned as strings.
    ''' </summary>
    Private Shared Function ConvertInvariantStringToObject(ByVal value As String, ByVal typ As DataType) As Object
        If value Is Nothing Then Return Nothing

        If typ = DataType.DateTime Then
            Return DateTime.Parse(value, CultureInfo.InvariantCulture).ToLocalTime()
        ElseIf typ = DataType.Numeric Then
            Return Double.Parse(value, CultureInfo.InvariantCulture)
        ElseIf typ = DataType.Bool Then
            Return Boolean.Parse(value)
        Else
            Return value
        End If
    End Function

#End Region

End Class
End Namespace
