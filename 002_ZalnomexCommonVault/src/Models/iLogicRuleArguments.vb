' Packages Vault job context for an iLogic rule so that it can be serialized to JSON and rebuilt
' later. The job-data constructor of iLogicRuleArguments fills a connection part and a job part.
' The connection part copies server, user and vault names from the job's connection. The job part
' keeps only the job id. When read, the job part looks the job up again through the shared
' VaultService instance and reads entity and parent ids from the job's parameters. It then
' resolves and caches the matching Vault entities, so every lazy getter needs
' VaultService.Instance to be connected before it is read.
Imports Newtonsoft.Json
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Namespace Models
Public Class iLogicRuleArguments

    Public Property VaultConnection As iLogicRuleArgumentVaultConnection
    Public Property VaultJob As iLogicRuleArgumentVaultJob

    ''' <summary>
    ''' Leaves both parts Nothing; Json.NET can use this constructor when deserializing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Both parts are built from the same job data, and neither part keeps a reference to it.
    ''' </summary>
    Public Sub New(jobData As JobData)
        VaultJob = New iLogicRuleArgumentVaultJob(jobData)
        VaultConnection = New iLogicRuleArgumentVaultConnection(jobData)
    End Sub
End Class

Public Class iLogicRuleArgumentVaultConnection

    Public Property FileServerName As String
    Public Property DataBaseServerName As String
    Public Property VaultName As String
    Public Property UserId As Long
    Public Property UserName As String
    Public Property Ticket As String
    Public Property SessionId As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only server, user and vault names are copied here; Ticket and SessionId keep their defaults
    ''' with this constructor.
    ''' </summary>
    Public Sub New(jobData As JobData)
        DataBaseServerName = jobData.VaultService.Connection.WebServiceManager.WebServiceCredentials.ServerIdentities.DataServer
        FileServerName = jobData.VaultService.Connection.WebServiceManager.WebServiceCredentials.ServerIdentities.FileServer
        UserId = jobData.VaultService.Connection.UserID
        UserName = jobData.VaultService.Connection.UserName
        VaultName = jobData.VaultService.Connection.Vault
    End Sub
End Class

Public Class iLogicRuleArgumentVaultJob
    ''' <summary>
    ''' Deserialization fails when the JSON lacks JobId, since every other member of this class is
    ''' derived from it.
    ''' </summary>
    <JsonRequired>
    Public Property JobId As Long
    Private Property _job As Autodesk.Connectivity.WebServices.Job
    <JsonIgnore>
    Public Overloads ReadOnly Property Job As Autodesk.Connectivity.WebServices.Job
        Get
            ' For a Long, comparing with Nothing means comparing with 0. A JobId of 0 therefore
            ' skips the lookup and returns Nothing. A found job is cached, so the search runs
            ' once.
            If _job Is Nothing AndAlso JobId <> Nothing Then
                ' Fetches up to 100000 jobs from the fixed start date in the call and takes the
                ' one whose Id equals JobId; First throws if it is not in that set.
                Dim allJobs = VaultService.Instance.Connection.WebServiceManager.JobService.GetJobsByDate(100000, New DateTime(2000, 1, 1))
                _job = allJobs.First(Function(x) x.Id = JobId)

            End If
            Return _job
        End Get
    End Property
    Private Property _jobEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
    <JsonIgnore>
    Public Overloads ReadOnly Property JobEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
        Get
            ' Reading JobEntityId loads Job first. A class id other than the five cases below
            ' leaves the cache empty, so the lookup is attempted again on every access.
            If _jobEntity Is Nothing AndAlso JobEntityId <> Nothing Then
                Select Case JobEntityClassId
                    Case "FILE"
                        ' FILE and ITEM ids are passed as iteration ids, the others as plain
                        ' entity ids. Each call asks for a single id and takes the value of the
                        ' first returned pair.
                        _jobEntity = VaultService.Instance.Connection.FileManager.GetFilesByIterationIds(New Long() {JobEntityId}).First.Value
                    Case "ITEM"
                        _jobEntity = VaultService.Instance.Connection.ItemManager.GetItemsByIterationId(New Long() {JobEntityId}).First.Value
                    Case "CO"
                        _jobEntity = VaultService.Instance.Connection.ChangeOrderManager.GetChangeOrdersByIds(New Long() {JobEntityId}).First.Value
                    Case "CUSTENT"
                        _jobEntity = VaultService.Instance.Connection.CustomObjectManager.GetCustomObjectsByIds(New Long() {JobEntityId}).First.Value
                    Case "FLDR"
                        _jobEntity = VaultService.Instance.Connection.FolderManager.GetFoldersByIds(New Long() {JobEntityId}).First.Value
                End Select
            End If
            Return _jobEntity
        End Get
    End Property

    Private Property _parentItem As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision
    <JsonIgnore>
    Public Overloads ReadOnly Property ParentItem As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision
        Get
            ' The parent getters follow the same pattern. A zero or missing id yields Nothing;
            ' otherwise one lookup runs and its result is cached.
            If _parentItem Is Nothing AndAlso ParentItemId <> Nothing Then
                _parentItem = VaultService.Instance.Connection.ItemManager.GetItemsByIterationId(New Long() {ParentItemId}).First.Value
            End If
            Return _parentItem
        End Get
    End Property

    Private Property _parentFile As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration
    <JsonIgnore>
    Public Overloads ReadOnly Property ParentFile As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration
        Get
            If _parentFile Is Nothing AndAlso ParentFileId <> Nothing Then
                _parentFile = VaultService.Instance.Connection.FileManager.GetFilesByIterationIds(New Long() {ParentFileId}).First.Value
            End If
            Return _parentFile
        End Get
    End Property

    Private Property _parentChangeOrder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder
    <JsonIgnore>
    Public Overloads ReadOnly Property ParentChangeOrder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder
        Get
            If _parentChangeOrder Is Nothing AndAlso ParentChangeOrderId <> Nothing Then
                _parentChangeOrder = VaultService.Instance.Connection.ChangeOrderManager.GetChangeOrdersByIds(New Long() {ParentChangeOrderId}).First.Value
            End If
            Return _parentChangeOrder
        End Get
    End Property

    Private Property _parentCustomObject As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.CustomObject
    <JsonIgnore>
    Public Overloads ReadOnly Property ParentCustomObject As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.CustomObject
        Get
            If _parentCustomObject Is Nothing AndAlso ParentCustomObjectId <> Nothing Then
                _parentCustomObject = VaultService.Instance.Connection.CustomObjectManager.GetCustomObjectsByIds(New Long() {ParentCustomObjectId}).First.Value
            End If
            Return _parentCustomObject
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property JobEntityClassId As String
        Get
            ' Returns Nothing when the job has no EntityClassId parameter, which matches no Case
            ' in JobEntity.
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "EntityClassId")?.Val
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property JobEntityId As Long
        Get
            ' The string Val is converted to Long implicitly, so "42" gives 42. A missing
            ' parameter becomes 0, which the getters treat as absent. Non-numeric text throws on
            ' conversion.
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "EntityId")?.Val
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property ParentItemId As Long
        Get
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "ParentItemId")?.Val
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property ParentFileId As Long
        Get
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "ParentFileId")?.Val
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property ParentChangeOrderId As Long
        Get
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "ParentChangeOrderId")?.Val
        End Get
    End Property

    <JsonIgnore>
    Private Overloads ReadOnly Property ParentCustomObjectId As Long
        Get
            Return Job.ParamArray.FirstOrDefault(Function(x) x.Name = "ParentCustomObjectId")?.Val
        End Get
    End Property

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Only the id is stored here; later lookups go through VaultService.Instance rather than
    ''' through this jobData's connection.
    ''' </summary>
    Public Sub New(jobData As JobData)

        JobId = jobData.Job.Id

    End Sub

End Class
End Namespace
