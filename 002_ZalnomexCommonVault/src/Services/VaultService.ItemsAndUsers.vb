' Wraps the Vault web services reached through Connection with item promotion and commit, role and
' permission checks, SOAP error parsing, searches and association lookups, browse dialogs,
' numbering-scheme caching, file copying, and the constructors. Each constructor builds the shared
' Connection and then calls AddConnectionEvent; every other member depends on that Connection.
' NumberingSchemes keeps a per-class cache in _numberingSchemes for the life of the instance.
' ReloadPropertyConditionList relies on Instance.AllPropertyDefinitions. GetProvider relies on the
' class's default indexer for property definitions.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.IO.Compression
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

Namespace Services
Partial Public Class VaultService

    ''' <summary>
    ''' A locked item comes back unchanged with no server calls. Otherwise the item goes through one
    ''' promotion: queue, get order, promote, read results, commit the collected revisions, then
    ''' reread the latest iteration by master id so the caller gets the committed state.
    ''' </summary>
    Public Function UpdateItem(item As Item) As Item
        If item.Locked Then
            Return item
        End If

        Dim unlockedItems As New List(Of Item)
        Dim updatedItem As Item
        Try

            Dim updatePromOrder As ItemAssignAll = ItemAssignAll.Default
            Dim requireMissFiles As Boolean = False
            ' The item's revision id is queued for promotion with default assign-all behaviour,
            ' and missing files are not required.
            Connection.WebServiceManager.ItemService.UpdatePromoteComponents(New Long() {item.RevId}, updatePromOrder, requireMissFiles)
            Dim promstamp As DateTime
            ' promstamp is filled by this call and then identifies the same promotion in the
            ' promote and results calls that follow.
            Dim promOrder As GetPromoteOrderResults = Connection.WebServiceManager.ItemService.GetPromoteComponentOrder(promstamp)
            ' Either array can come back null or empty, so each promote call runs only when it has
            ' entries.
            If promOrder.PrimaryArray IsNot Nothing AndAlso promOrder.PrimaryArray.Length > 0 Then Connection.WebServiceManager.ItemService.PromoteComponents(promstamp, promOrder.PrimaryArray)
            If promOrder.NonPrimaryArray IsNot Nothing AndAlso promOrder.NonPrimaryArray.Length > 0 Then Connection.WebServiceManager.ItemService.PromoteComponentLinks(promOrder.NonPrimaryArray)

            Dim promResults As ItemsAndFiles = Connection.WebServiceManager.ItemService.GetPromoteComponentsResults(promstamp)
            If promResults.ItemRevArray IsNot Nothing Then
                For index As Integer = 0 To promResults.ItemRevArray.Length - 1
                    ' StatusArray is read in parallel with ItemRevArray by index. Each revision
                    ' whose status differs from 1 is collected for commit and, on failure, for
                    ' undo.
                    If promResults.StatusArray(index) <> 1 Then unlockedItems.Add(promResults.ItemRevArray(index))
                Next
            End If

            If unlockedItems.Count > 0 Then
                ' Commit happens only when at least one revision was collected, so an empty
                ' promotion makes no commit call.
                Connection.WebServiceManager.ItemService.UpdateAndCommitItems(unlockedItems.ToArray())
            End If


            updatedItem = Connection.WebServiceManager.ItemService.GetLatestItemByItemMasterId(item.MasterId)
        Catch
            ' Only revisions already collected are undone, one call per item. A failure before
            ' collection undoes nothing. The original exception is then rethrown unchanged.
            For Each unlockedItem In unlockedItems
                Connection.WebServiceManager.ItemService.UndoEditItems(New Long() {unlockedItem.Id})
            Next
            Throw
        End Try

        Return updatedItem
    End Function
    ''' <summary>
    ''' Both outputs are reset first, so a non-SOAP exception yields Nothing and an empty list. Any
    ''' missing XML node raises inside the Try and is swallowed; by then errorCode may already be
    ''' set. Example: a detail errorcode of " 1387 " trims to "1387", which is listed, so each
    ''' sl:restriction child's sl:code attribute is added.
    ''' </summary>
    Public Shared Sub GetErrorAndRestrictionCodesString(ByVal e As System.Exception, ByRef errorCode As String, ByRef restrictionCodes As List(Of String))
        Dim soapEx As System.Web.Services.Protocols.SoapException
        soapEx = TryCast(e, System.Web.Services.Protocols.SoapException)
        errorCode = Nothing
        restrictionCodes = New List(Of String)()
        ' Restrictions are read only for these three codes. Any other code is returned with an
        ' empty restriction list.
        Dim errorCodeList As String() = {"1092", "1387", "1633"}
        If Not (soapEx Is Nothing) Then
            Try
                errorCode = soapEx.Detail("sl:sldetail")("sl:errorcode").InnerText.Trim()
                If errorCodeList.Contains(errorCode) Then
                    Dim nodes As XmlNodeList
                    nodes = soapEx.Detail("sl:sldetail")("sl:restrictions").ChildNodes
                    For Each node As XmlNode In nodes
                        ' Child nodes with any other name, and nodes that are not elements, are
                        ' skipped.
                        If node.Name = "sl:restriction" Then
                            Dim element As XmlElement
                            element = TryCast(node, XmlElement)
                            If Not (element Is Nothing) Then
                                restrictionCodes.Add(element.GetAttribute("sl:code"))
                            End If
                        End If
                    Next
                End If
            Catch
            End Try
        End If
    End Sub
    Public Function IsAdmin() As Boolean
        ' The role name is matched case-insensitively against the current user's roles.
        Return UserHasRoles("Administrator", Connection.UserID)
    End Function
    Public Function LogedInUserHasRoles(roleName As String) As Boolean
        Return UserHasRoles(roleName, Connection.UserID)
    End Function
    ''' <summary>
    ''' Any exception from the role lookup returns False, so a failed lookup looks the same as a
    ''' missing role. A null role array also ends here, because Any throws on null.
    ''' </summary>
    Public Function UserHasRoles(roleName As String, userID As Long) As Boolean
        Try

            Dim roles As IEnumerable(Of Autodesk.Connectivity.WebServices.Role) = Connection.WebServiceManager.AdminService.GetRolesByUserId(userID)
            Return roles.Any(Function(rol) String.Equals(rol.Name, roleName, StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists are processed in order. The first unresolved property stops the loop, leaving earlier
    ''' lists already rebound.
    ''' </summary>
    Public Sub ReloadPropertyConditionLists(conditionLists As IEnumerable(Of Models.ConditionList))
        For Each conditionList As Models.ConditionList In conditionLists
            ReloadPropertyConditionList(conditionList)
        Next
    End Sub
    ''' <summary>
    ''' Each condition's definition is replaced by the first vault definition with the same display
    ''' name, so later searches use the server's definition. A missing name throws; conditions
    ''' before it stay replaced.
    ''' </summary>
    Public Sub ReloadPropertyConditionList(conditionList As Models.ConditionList)
        For Each condition As Models.Condition In conditionList.Conditions
            Dim existingDef = Instance.AllPropertyDefinitions.FirstOrDefault(Function(pdef) pdef.DispName = condition.PropertyDefinition.DispName)
            If existingDef Is Nothing Then
                Throw New Exception(String.Format("Property not found in vault {0}", condition.PropertyDefinition.DispName))
            Else
                condition.PropertyDefinition = existingDef
            End If

        Next
    End Sub
    ''' <summary>
    ''' Builds a single must-match condition on the "Custom Object Name" property, limited to the
    ''' CUSTENT class, and delegates to FindEntities.
    ''' </summary>
    Public Function GetExistingCustomObjects(customObjectName As String) As IEnumerable(Of Entities.IEntity)
        Dim condition As New Models.SearchCondition()
        condition.PropertyName = "Custom Object Name"
        condition.PropertyType = PropertySearchType.SingleProperty
        condition.SearchOperator = 3
        condition.SearchRule = SearchRuleType.Must
        condition.SearchText = customObjectName
        Dim conditionList As New Models.SearchConditionList()
        conditionList.EntityClassId = "CUSTENT"
        conditionList.SearchConditions.Add(condition)
        Return FindEntities(conditionList, False, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Finds the "Provider" definition for the entity's class, reads its value for this iteration,
    ''' and tests case-insensitive substrings in the order Inventor, Autocad, Office; the first
    ''' match wins. Example: "AutoCAD Mechanical" upper-cases to "AUTOCAD MECHANICAL", which
    ''' contains "AUTOCAD", so Autocad is returned. A missing definition, property or value gives
    ''' Uknown.
    ''' </summary>
    Public Function GetProvider(ent As Entities.IEntity) As Provider
        Dim propDef As PropDef = Me(ent.EntityClass.ServerId).FirstOrDefault(Function(pd) pd.DispName = "Provider")
        If propDef IsNot Nothing Then
            Dim propertyInstance As PropInst = Connection.WebServiceManager.PropertyService.GetProperties(ent.EntityClass.ServerId, ent.EntityIterationId.ToSingleArray(), New Long() {propDef.Id}).FirstOrDefault()
            If propertyInstance IsNot Nothing AndAlso propertyInstance.Val IsNot Nothing Then
                Select Case True
                    Case propertyInstance.Val.ToString().ToUpper().Contains("Inventor".ToUpper())
                        Return Provider.Inventor
                    Case propertyInstance.Val.ToString().ToUpper().Contains("Autocad".ToUpper())
                        Return Provider.Autocad
                    Case propertyInstance.Val.ToString().ToUpper().Contains("Office".ToUpper())
                        Return Provider.Office
                    Case Else
                        Return Provider.Uknown
                End Select
            End If
            Return Provider.Uknown
        End If
        Return Provider.Uknown
    End Function

    Public Function GetChangeOrderFileRecords(changeOrder As Entities.ChangeOrder) As IEnumerable(Of Entities.IEntity)
        ' Only FILE associations of this change-order iteration are requested.
        Dim records As ChangeOrderEntAssoc() = Connection.WebServiceManager.ChangeOrderService.GetAssociationsByChangeOrderIDs(New Long() {changeOrder.EntityIterationId}, "FILE")
        If records IsNot Nothing Then
            ' Records with null or empty id arrays are dropped before flattening, so all file ids
            ' are fetched in one call.
            Dim files As IEnumerable(Of Long()) = records.Where(Function(record) record.EntIdArray IsNot Nothing AndAlso record.EntIdArray.Any()).[Select](Function(record) record.EntIdArray)
            Dim fileIdsToGet As Long() = files.SelectMany(Function(x) x).ToArray()
            ' With no ids there is no file call, and the empty sequence below is returned.
            If fileIdsToGet.Any() Then
                Return Connection.WebServiceManager.DocumentService.GetFilesByIds(fileIdsToGet).ToFileIterations()
            End If
        End If
        Return Enumerable.Empty(Of Entities.IEntity)()
    End Function
    ''' <summary>
    ''' Opens a single-select dialog in which only FLDR entities can be chosen. It returns the first
    ''' selection, or Nothing when the dialog returns no result or no selection.
    ''' </summary>
    Public Function BrowseFolder() As Entities.IEntity
        Dim settings As New Forms.Settings.SelectEntitySettings()

        ' A key separate from BrowseFile keeps the two dialogs' persisted state apart.
        settings.PersistenceKey = "BrowseFolder"
        settings.MultipleSelect = False
        settings.ConfigureRevisions(False, False, False)
        settings.ConfigureActionButtons("Select", Nothing, Nothing, True)
        settings.DialogCaption = "Choose folder"
        settings.SelectionTextLabel = "Folder name: "
        settings.ClearTextBoxOnNonActionableEntity = True
        settings.ActionableEntityClassIds.AddRange(New String() {"FLDR"})

        Dim result = Forms.Library.SelectEntity(Connection, settings)

        If result IsNot Nothing AndAlso result.SelectedEntities.Any() Then
            Return result.SelectedEntities.First()
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Same dialog setup as BrowseFolder, but only FILE entities can be chosen, and the dialog
    ''' state is stored under its own key.
    ''' </summary>
    Public Function BrowseFile() As Entities.IEntity
        Dim settings As New Forms.Settings.SelectEntitySettings()

        settings.PersistenceKey = "BrowseFile"
        settings.MultipleSelect = False
        settings.ConfigureRevisions(False, False, False)
        settings.ConfigureActionButtons("Select", Nothing, Nothing, True)
        settings.DialogCaption = "Choose file"
        settings.SelectionTextLabel = "File name: "
        settings.ClearTextBoxOnNonActionableEntity = True
        settings.ActionableEntityClassIds.AddRange(New String() {"FILE"})

        Dim result = Forms.Library.SelectEntity(Connection, settings)

        If result IsNot Nothing AndAlso result.SelectedEntities.Any() Then
            Return result.SelectedEntities.First()
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Reads the latest BOM for the child's iteration as of today's date. It keeps the associations
    ''' typed Parent and returns the revisions in ItemRevArray whose RevId equals one of those
    ''' associations' UsgRevId.
    ''' </summary>
    Public Function GetItemParents(childItem As Entities.IEntity) As IEnumerable(Of Entities.IEntity)

        Dim bomRes = Connection.WebServiceManager.ItemService.GetItemBOMByItemIdAndDate(childItem.EntityIterationId, DateTime.Today, BOMTyp.Latest, CType(16, BOMViewEditOptions))
        If bomRes.ItemAssocArray IsNot Nothing AndAlso bomRes.ItemAssocArray.Any() Then
            Dim parentRevIds = bomRes.ItemAssocArray.Where(Function(ass) ass.Typ = ItemAssocType.Parent).ToArray()
            Dim parents = bomRes.ItemRevArray.Where(Function(iter) parentRevIds.Any(Function(ass) ass.UsgRevId = iter.RevId)).ToArray()

            Return parents.ToItemRevisions()
        End If
        ' Without associations the result is an empty sequence, not Nothing.
        Return Enumerable.Empty(Of Entities.ItemRevision)()
    End Function
    Public Function GetItemChildren(parentItem As Entities.IEntity) As IEnumerable(Of Entities.IEntity)
        ' BOM associations are requested for the parent's iteration id. ToItemIds turns them into
        ' ids that ItemManager resolves into a dictionary keyed by iteration id, whose values are
        ' returned.
        Dim bhoItems As ItemAssoc() = Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(New Long() {parentItem.EntityIterationId}, False)
        If bhoItems IsNot Nothing AndAlso bhoItems.Any() Then
            Dim iterList As Dictionary(Of Long, Entities.ItemRevision) = Connection.ItemManager.GetItemsByIterationId(bhoItems.ToItemIds())
            Return iterList.Values.ToArray()
        End If
        Return Enumerable.Empty(Of Entities.ItemRevision)()
    End Function
    Public Function HasJobServiceRolePermission(ByVal apiCallName As String) As Boolean
        ' The name is wrapped in a one-element array, so the lone answer is the first element of
        ' the result.
        Return HasJobServiceRolePermissions(New String() {apiCallName}).First()
    End Function
    Public Function HasJobServiceRolePermissions(ByVal apiCallNames As IEnumerable(Of String)) As IEnumerable(Of Boolean)
        ' A null input reaches the server as null through the ?. operator rather than failing
        ' here.
        Return Connection.WebServiceManager.JobService.CheckRolePermissions(apiCallNames?.ToArray())
    End Function
    Public Function HasKnowledgeVaultServiceRolePermissions(ByVal apiCallNames As IEnumerable(Of String)) As IEnumerable(Of Boolean)
        Return Connection.WebServiceManager.KnowledgeVaultService.CheckRolePermissions(apiCallNames?.ToArray())
    End Function

    ''' <summary>
    ''' Activated schemes are fetched once per entity class id and then served from the cache, so
    ''' later server changes are not seen by this instance. A null or empty answer is cached as an
    ''' empty sequence, so that class is not queried again.
    ''' </summary>
    Public ReadOnly Property NumberingSchemes(ByVal entityClassId As String, Optional dummy As String = Nothing) As IEnumerable(Of NumSchm)
        Get
            If _numberingSchemes Is Nothing Then
                _numberingSchemes = New Dictionary(Of String, IEnumerable(Of NumSchm))()
            End If
            If Not _numberingSchemes.ContainsKey(entityClassId) Then
                Dim schemes As NumSchm() = Connection.WebServiceManager.NumberingService.GetNumberingSchemes(entityClassId, NumSchmType.Activated)
                If schemes IsNot Nothing AndAlso schemes.Any() Then
                    _numberingSchemes.Add(entityClassId, schemes.ToList())
                Else
                    _numberingSchemes.Add(entityClassId, Enumerable.Empty(Of NumSchm)())
                End If
            End If
            Return _numberingSchemes(entityClassId)
        End Get
    End Property

    Public Function CopyFile(sourceFile As Entities.FileIteration, targetName As String, targetFolder As Folder) As Entities.FileIteration
        ' Resolves the folder to its full path and uses the path overload.
        Return CopyFile(sourceFile, targetName, targetFolder.FullName)
    End Function
    ''' <summary>
    ''' Gets a download ticket for the source iteration and copies its content on the file store,
    ''' which returns upload bytes for the copy. It then resolves the target folder by path and adds
    ''' the copy there. The new file keeps the source's last-modified date, classification and
    ''' hidden flag, and gets an empty comment.
    ''' </summary>
    Public Function CopyFile(sourceFile As Entities.FileIteration, targetName As String, targetFolder As String) As Entities.FileIteration
        Dim oByteArray As ByteArray = Connection.WebServiceManager.DocumentService.GetDownloadTicketsByFileIds(sourceFile.EntityIterationId.ToSingleArray()).First()
        Dim fileExt As String = System.IO.Path.GetExtension(sourceFile.EntityName)
        Dim oPropWriteResults As PropWriteResults
        Dim newFileBytes As Byte() = Connection.WebServiceManager.FilestoreService.CopyFile(oByteArray.Bytes, Nothing, True, Nothing, oPropWriteResults)
        Dim newFolder As Folder = Connection.WebServiceManager.DocumentService.GetFolderByPath(targetFolder)
        ' targetName is used as the complete file name, and the source extension is not added to
        ' it.
        Dim newFile As File = Connection.WebServiceManager.DocumentService.AddUploadedFile(newFolder.Id, targetName, String.Empty, sourceFile.LastModifiedDate, Nothing, Nothing, sourceFile.FileClassification, sourceFile.IsHidden, newFileBytes.ToByteArray())
        Return New Entities.FileIteration(Connection, newFile)
    End Function


#Region "constructors"
    ''' <summary>
    ''' Builds the Connection from an existing web-service host: its manager, its vault name, the
    ''' session user's id and the data server. AddConnectionEvent must follow once _connection
    ''' exists.
    ''' </summary>
    Public Sub New(webService As IWebService, Optional authenticationFlags As AuthenticationFlags = AuthenticationFlags.Standard)
        _connection = New Connection(webService.WebServiceManager, webService.WebServiceManager.WebServiceCredentials.VaultName, webService.Session.User.Id, webService.WebServiceManager.WebServiceCredentials.ServerIdentities.DataServer, authenticationFlags)
        AddConnectionEvent()
    End Sub
    ''' <summary>
    ''' Same as above, but the vault name, user id and data server all come from the manager's own
    ''' credentials.
    ''' </summary>
    Public Sub New(webService As Autodesk.Connectivity.WebServicesTools.WebServiceManager, Optional authenticationFlags As AuthenticationFlags = AuthenticationFlags.Standard)
        _connection = New Connection(webService, webService.WebServiceCredentials.VaultName, webService.WebServiceCredentials.Session.User.Id, webService.WebServiceCredentials.ServerIdentities.DataServer, authenticationFlags)
        AddConnectionEvent()
    End Sub
    ''' <summary>
    ''' Reuses an existing session by its id rather than signing in. Server identities, credentials
    ''' and a new manager are built from the raw values, and the flags are always Standard.
    ''' </summary>
    Public Sub New(dataServer As String, fileServer As String, vaultName As String, userId As Long, sessionId As String)
        Dim ser As New Autodesk.Connectivity.WebServicesTools.ServerIdentities()
        ser.DataServer = dataServer
        ser.FileServer = fileServer
        Dim credentials As New Autodesk.Connectivity.WebServicesTools.SessionCredentials(ser, vaultName, sessionId)
        Dim manager As New Autodesk.Connectivity.WebServicesTools.WebServiceManager(credentials)
        _connection = New Connection(manager, vaultName, userId, dataServer, AuthenticationFlags.Standard)
        AddConnectionEvent()
    End Sub
#End Region

End Class
End Namespace
