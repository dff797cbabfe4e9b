' Wraps a Vault connection and lazily caches server metadata read through its web services:
' products, server configuration, property, revision, lifecycle, custom entity and category
' definitions, units of measure, folders and the working folder. Getters query the server only
' when their cached value is missing and then keep the result, so the first read needs a live
' Connection. Most backing fields, including the connection itself, are Shared, so every instance
' sees the same connection and caches; products, server configuration, default unit and the folder
' lookup belong to one instance. Constructors set the shared connection by login, from an existing
' connection or from credentials, then call AddConnectionEvent, and ResetEnvironment empties the
' cached values so later reads return to the server.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Zalnomex.Common.Utils

Namespace Services
Partial Public Class VaultService
    Public Shared Event OnVaultConnetionChanged As OnVaultConnetionChangedEventHandler

#Region "Vault Connection Properties"
    Private Shared _vaultDataServerName$
    Private Shared _vaultUserName$
    Private Shared _vaultName$
    ''' <summary>
    ''' Shared, so constructing any VaultService replaces the connection seen by all instances and
    ''' by every shared cache below.
    ''' </summary>
    Private Shared _connection As Connection

    Private Property _supportedProducts As IEnumerable(Of Product)

    Public ReadOnly Property SupportedProducts As IEnumerable(Of Product)
        Get
            If _supportedProducts Is Nothing Then
                ' ToArray takes a snapshot so the service is asked once per instance; reading this
                ' before Connection is set fails on the Nothing connection.
                _supportedProducts = Connection.WebServiceManager.InformationService.GetSupportedProducts.ToArray()
            End If
            Return _supportedProducts
        End Get
    End Property
    ''' <summary>
    ''' Is Vault is Professional; filter "Is Professional" version of vault
    ''' </summary>
    ''' <returns>Vault is Professional (boolean value)</returns>
    Public ReadOnly Property IsProfessional As Boolean
        Get
            ' True as soon as one reported product is a professional edition; several getters
            ' below use this to skip services a non-professional vault does not offer.
            Return SupportedProducts.Any(Function(x) x.IsProfessionalEdition)
        End Get
    End Property

    Public ReadOnly Property ProductVersion As Double
        Get
            ' Maps the first two characters of the first product's version string to a release
            ' year, for example a version beginning "26" returns 2021. With no product the
            ' null-conditional chain yields Nothing, which CInt turns into 0 and sends to Case
            ' Else; an unlisted prefix also returns 0.
            Select Case True
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 24)
                    Return 2019
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 25)
                    Return 2020
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 26)
                    Return 2021
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 27)
                    Return 2022
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 28)
                    Return 2023
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 29)
                    Return 2024
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 30)
                    Return 2025
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 31)
                    Return 2026
                Case (CInt(SupportedProducts.FirstOrDefault()?.ProductVersion.Substring(0, 2)) = 32)
                    Return 2027
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    Private Property _serverConfiguration As ServerCfg = Nothing

    Public ReadOnly Property ServerConfiguration As ServerCfg
        Get
            If _serverConfiguration Is Nothing Then
                Try
                    ' On failure the error is shown and the field stays Nothing, so this getter
                    ' returns Nothing and the next read tries the server again.
                    _serverConfiguration = Connection.WebServiceManager.AdminService.GetServerConfiguration()
                Catch ex As Exception
                    Global.Autodesk.DataManagement.Client.Framework.Forms.Library.ShowError(ex, "Error get ServerConfiguration")
                End Try
            End If
            Return _serverConfiguration
        End Get
    End Property

    Public Property VaultDataServerName$
        Get
            ' A value given through the setter wins; an empty or whitespace value makes the getter
            ' derive the name from the connection's data server again.
            If String.IsNullOrWhiteSpace(_vaultDataServerName) Then
                Dim server$ = Connection.WebServiceManager.WebServiceCredentials.ServerIdentities.DataServer
                ' Keeps only the text after the last slash. Example: "server/sub/" loses its
                ' trailing slash to give "server/sub"; InStrRev returns the 1-based position 7,
                ' which is also the 0-based start of the part after the slash, so Substring(7, 3)
                ' gives "sub". A name without a slash is kept whole.
                If server.EndsWith("/") Then
                    server = server.Remove(server.Length - 1, 1)
                End If
                If server.Contains("/") Then
                    Dim lIndex% = InStrRev(server, "/")
                    server = server.Substring(lIndex, server.Length - lIndex)
                End If
                _vaultDataServerName = server
            End If

            Return _vaultDataServerName
        End Get
        Set(value$)
            _vaultDataServerName = value
        End Set
    End Property

    Public Property VaultUserName$
        Get
            If String.IsNullOrWhiteSpace(_vaultUserName) Then
                ' Same pattern as the server name: a blank cached value falls back to the
                ' connection's user name.
                _vaultUserName = Connection.UserName
            End If

            Return _vaultUserName
        End Get
        Set(value$)
            _vaultUserName = value
        End Set
    End Property

    Public Property VaultName$
        Get
            If String.IsNullOrWhiteSpace(_vaultName) Then
                _vaultName = Connection.Vault
            End If

            Return _vaultName
        End Get
        Set(value$)
            _vaultName = value
        End Set
    End Property

    Public Property Connection As Connection
        Get
            Return _connection
        End Get
        Set(value As Connection)
            _connection = value
        End Set
    End Property

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return Connection IsNot Nothing AndAlso Connection.IsConnected
        End Get
    End Property

    Private Shared _vaultWorkFolder$ = String.Empty

    Public Property WorkFolder$
        Get
            If String.IsNullOrWhiteSpace(_vaultWorkFolder) Then
                ' When the server enforces a working folder, its required location is both cached
                ' and pushed into the connection's working folder manager for the root "$", so
                ' both agree; otherwise the folder currently mapped to "$" is read.
                If Connection.WebServiceManager.DocumentService.GetEnforceWorkingFolder Then
                    _vaultWorkFolder = Connection.WebServiceManager.DocumentService.GetRequiredWorkingFolderLocation()
                    Connection.WorkingFoldersManager.SetWorkingFolder("$", New FolderPathAbsolute(_vaultWorkFolder))
                Else
                    _vaultWorkFolder = Connection.WorkingFoldersManager.GetWorkingFolder("$").FullPath
                End If
            End If
            Return _vaultWorkFolder
        End Get
        Set(value As String)
            _vaultWorkFolder = value
        End Set
    End Property

    Private Shared _propertyDefinitionsVdf As PropertyDefinitionDictionary = Nothing
    Public ReadOnly Property PropertyDefinitionsVdf As PropertyDefinitionDictionary
        Get
            ' Loaded only while connected; when not connected this returns Nothing and leaves the
            ' field empty so a later read can still load it.
            If _propertyDefinitionsVdf Is Nothing AndAlso IsConnected Then
                _propertyDefinitionsVdf = Connection.PropertyManager.GetPropertyDefinitions(Nothing, Nothing, CType(65535, PropertyDefinitionFilter))
            End If

            Return _propertyDefinitionsVdf
        End Get
    End Property

    Private Shared _revisionDefinitions As IEnumerable(Of RevDef) = Nothing

    Public ReadOnly Property RevisionDefinitions As IEnumerable(Of RevDef)
        Get
            If _revisionDefinitions Is Nothing Then
                _revisionDefinitions = Connection.WebServiceManager.RevisionService.GetAllRevisionDefinitionInfo.RevDefArray
            End If

            Return _revisionDefinitions
        End Get
    End Property

    Private Shared _customEntityDefinitions As IEnumerable(Of CustEntDef) = Nothing

    Public ReadOnly Property CustomEntityDefinitions As IEnumerable(Of CustEntDef)
        Get
            If _customEntityDefinitions Is Nothing Then
                ' Starts as an empty sequence so a non-professional vault caches an empty result
                ' and never calls the custom entity service.
                _customEntityDefinitions = Enumerable.Empty(Of CustEntDef)()
                If IsProfessional Then
                    _customEntityDefinitions = Connection.WebServiceManager.CustomEntityService.GetAllCustomEntityDefinitions()
                End If
            End If
            Return _customEntityDefinitions
        End Get
    End Property

    Private Shared _lifeCycleDefinitions As IEnumerable(Of LfCycDef) = Nothing

    Public ReadOnly Property LifeCycleDefinitions As IEnumerable(Of LfCycDef)
        Get
            If _lifeCycleDefinitions Is Nothing Then
                _lifeCycleDefinitions = Connection.WebServiceManager.LifeCycleService.GetAllLifeCycleDefinitions()
            End If
            Return _lifeCycleDefinitions
        End Get
    End Property

    Private Shared _propertyDefinitions As Dictionary(Of String, IEnumerable(Of PropDef)) = Nothing
    Private Shared _allPropertyDefinitions As IEnumerable(Of PropDef) = Nothing

    ''' <summary>
    ''' Default property keyed by entity class id, with one cached entry per id. Without a
    ''' professional vault only "FILE" and "FLDR" are queried; any other id is stored as an empty
    ''' sequence, and that empty entry stays cached until ResetEnvironment.
    ''' </summary>
    Default Public ReadOnly Property PropertyDefinitions(entType$) As IEnumerable(Of PropDef)
        Get
            If _propertyDefinitions Is Nothing Then
                _propertyDefinitions = New Dictionary(Of String, IEnumerable(Of PropDef))()
            End If
            If Not _propertyDefinitions.ContainsKey(entType) Then
                Dim propDefs As IEnumerable(Of PropDef) = Enumerable.Empty(Of PropDef)
                If IsProfessional OrElse entType = "FILE" OrElse entType = "FLDR" Then
                    propDefs = Connection.WebServiceManager.PropertyService.GetPropertyDefinitionsByEntityClassId(entType).ToArray()
                End If
                _propertyDefinitions.Add(entType, propDefs)
            End If
            Return _propertyDefinitions(entType)
        End Get
    End Property

    Public ReadOnly Property AllPropertyDefinitions As IEnumerable(Of PropDef)
        Get
            If _allPropertyDefinitions Is Nothing Then
                ' Each class is prepended, so the combined order is LINK, FLDR, then ITEM, CUSTENT
                ' and CO when professional, then FILE. On a non-professional vault LINK resolves
                ' to an empty sequence through PropertyDefinitions, leaving only folder and file
                ' definitions.
                _allPropertyDefinitions = PropertyDefinitions("FILE").ToArray()
                If IsProfessional Then
                    _allPropertyDefinitions = PropertyDefinitions("CO").ToArray().Concat(_allPropertyDefinitions)
                    _allPropertyDefinitions = PropertyDefinitions("CUSTENT").ToArray().Concat(_allPropertyDefinitions)
                    _allPropertyDefinitions = PropertyDefinitions("ITEM").ToArray().Concat(_allPropertyDefinitions)
                End If
                _allPropertyDefinitions = PropertyDefinitions("FLDR").ToArray().Concat(_allPropertyDefinitions)
                _allPropertyDefinitions = PropertyDefinitions("LINK").ToArray().Concat(_allPropertyDefinitions)

                ' Removes definitions repeated across classes: for each distinct Id, First picks
                ' the earliest entry in the order above, so an Id found under LINK and FILE keeps
                ' the LINK copy. ToArray runs the lambda before the field is reassigned, so First
                ' still reads the concatenated list.
                Dim propIds As Long() = _allPropertyDefinitions.Select(Function(x) x.Id).Distinct().ToArray()
                _allPropertyDefinitions = propIds.Select(Function(x) _allPropertyDefinitions.First(Function(d) d.Id = x)).ToArray()
            End If
            Return _allPropertyDefinitions
        End Get
    End Property

    Private Shared _units As IEnumerable(Of UnitOfMeasure) = Nothing

    Public ReadOnly Property Units As IEnumerable(Of UnitOfMeasure)
        Get
            If _units Is Nothing Then
                _units = Connection.WebServiceManager.ItemService.GetAllUnitsOfMeasure()
            End If
            Return _units
        End Get
    End Property

    Private Shared _categories As Dictionary(Of String, IEnumerable(Of Cat)) = Nothing

    Public ReadOnly Property Categories(entType$) As IEnumerable(Of Cat)
        Get
            If _categories Is Nothing Then
                _categories = New Dictionary(Of String, IEnumerable(Of Cat))()
            End If
            If Not _categories.ContainsKey(entType) Then
                ' One call per entity class id; ToArray fixes the returned categories so later
                ' reads come from the dictionary.
                _categories.Add(entType, Connection.WebServiceManager.CategoryService.GetCategoriesByEntityClassId(entType, True).ToArray())
            End If
            Return _categories(entType)
        End Get
    End Property

    Private Shared _numberingSchemes As Dictionary(Of String, IEnumerable(Of NumSchm)) = Nothing

#End Region
    Private Shared Property _instance As VaultService

    Public Shared ReadOnly Property Instance As VaultService
        Get
            ' Returns the shared field as it stands; no instance is created here.
            Return _instance
        End Get
    End Property

    Private _folderById As New Dictionary(Of Long, Global.Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder)
    Public ReadOnly Property FolderById(folderId As Long) As Global.Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder
        Get
            ' Caches by folder id per instance. An id the server does not return is stored as
            ' Nothing, and that Nothing is returned later without asking the server again.
            If Not _folderById.ContainsKey(folderId) Then
                _folderById.Add(folderId, Connection.FolderManager.GetFoldersByIds(folderId.ToSingleArray()).Values.FirstOrDefault())
            End If
            Return _folderById(folderId)
        End Get
    End Property

    Private Property _defaultUnitOfMeasure As UnitOfMeasure = Nothing

    Public ReadOnly Property DefaultUnitOfMeasure As UnitOfMeasure
        Get
            If _defaultUnitOfMeasure Is Nothing Then
                ' An empty or blank vault option falls back to the unit named "Each" from Units,
                ' which may itself be Nothing; otherwise the option must hold an integer id,
                ' because Convert.ToInt32 throws on other text.
                Dim defaultUnitOfMeasureId = Connection.WebServiceManager.KnowledgeVaultService.GetVaultOption("3a1014ff-35c2-44c3-ad0e-9f4d18f8137d_DEFAULT_UNIT_OF_MEASURE")
                If String.IsNullOrWhiteSpace(defaultUnitOfMeasureId) Then
                    _defaultUnitOfMeasure = Units.FirstOrDefault(Function(x) x.UnitName = "Each")
                Else
                    _defaultUnitOfMeasure = Connection.WebServiceManager.ItemService.GetUnitOfMeasureById(Convert.ToInt32(defaultUnitOfMeasureId))
                End If
            End If
            Return _defaultUnitOfMeasure
        End Get
    End Property

    Public Sub New(Optional logIn As Boolean = False)
        ' Without logIn the shared connection is left untouched, so an instance built this way
        ' uses whatever connection an earlier constructor or setter stored.
        If logIn Then
            _connection = Global.Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.Login(New LoginSettings() With {.AutoLoginMode = CType(2, LoginSettings.AutoLoginModeValues)})
        End If
        AddConnectionEvent()
    End Sub

    Public Sub New(con As Connection)
        _connection = con
        AddConnectionEvent()
    End Sub

    ''' <summary>
    ''' Uses one server for both data and files and marks the credentials as the default logged user
    ''' only when authFlag equals 8.
    ''' </summary>
    Public Sub New(serverName$, vaultName$, userName$, password$, Optional authFlag As AuthenticationFlags = CType(1, AuthenticationFlags))
        Dim isDefaultLoggedUser = False
        If authFlag = CType(8, AuthenticationFlags) Then
            isDefaultLoggedUser = True
        End If

        Dim credentials As New UserPasswordCredentials(New ServerIdentities() With {.DataServer = serverName, .FileServer = serverName}, vaultName, userName, password, isDefaultLoggedUser)
        Dim wsm As New WebServiceManager(credentials)
        ' Resolves the user id by exact name match among all users; First throws when no user has
        ' that name, so the connection is not created.
        Dim userId = wsm.AdminService.GetAllUsers().Where(Function(u) u.Name = userName).[Select](Function(user) user).First().Id
        _connection = New Connection(wsm, vaultName, userId, serverName, authFlag)
        AddConnectionEvent()
    End Sub

    ''' <summary>
    ''' Same steps as the single-server constructor, but data and file servers are given separately
    ''' and the Connection is built with the data server.
    ''' </summary>
    Public Sub New(dataServer$, fileServer$, vaultName$, userName$, password$, Optional authFlag As AuthenticationFlags = CType(1, AuthenticationFlags))
        Dim isDefaultLoggedUser = False
        If authFlag = CType(8, AuthenticationFlags) Then
            isDefaultLoggedUser = True
        End If

        Dim credentials As New UserPasswordCredentials(New ServerIdentities() With {.DataServer = dataServer, .FileServer = fileServer}, vaultName, userName, password, isDefaultLoggedUser)
        Dim wsm As New WebServiceManager(credentials)
        Dim userId = wsm.AdminService.GetAllUsers().Where(Function(u) u.Name = userName).[Select](Function(user) user).First().Id
        _connection = New Connection(wsm, vaultName, userId, dataServer, authFlag)
        AddConnectionEvent()
    End Sub

    Private Shared _connectionChangedEventHandled As Boolean = False

    ''' <summary>
    ''' Clears the shared and instance caches, including values set through the name and work folder
    ''' setters, so each getter reloads from the current connection on its next read; the connection
    ''' itself is kept.
    ''' </summary>
    Private Sub ResetEnvironment()
        _serverConfiguration = Nothing
        _supportedProducts = Nothing
        _folderById.Clear()
        _propertyDefinitions = Nothing
        _allPropertyDefinitions = Nothing
        _units = Nothing
        _defaultUnitOfMeasure = Nothing
        _categories = Nothing
        _lifeCycleDefinitions = Nothing
        _numberingSchemes = Nothing
        _customEntityDefinitions = Nothing
        _revisionDefinitions = Nothing
        _propertyDefinitionsVdf = Nothing
        _vaultWorkFolder = String.Empty
        _vaultDataServerName = String.Empty
        _vaultUserName = String.Empty
        _vaultName = String.Empty
    End Sub

End Class

End Namespace
