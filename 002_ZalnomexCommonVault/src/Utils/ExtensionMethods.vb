' These extension methods convert between the Vault web-service types (File, Folder, Item,
' CustEnt, ChangeOrder, PropInst, Lnk), the framework's currency entities (FileIteration,
' ItemRevision, Folder, CustomObject, ChangeOrder) and the application's Entity and File models.
' Nearly every method reaches the server or its cached lookups through the shared
' VaultService.Instance, so they depend on that instance already holding a connection, a work
' folder and the property definitions. Path helpers translate between "$/" Vault names and local
' work-folder paths, and CheckIn uses them to locate the local copy it uploads. Conversions
' dispatch on the entity's server class id ("FILE", "FLDR", "ITEM", "CUSTENT", "CO"). Category
' icons are cached for the lifetime of the module in a dictionary shared by all callers.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports System.Windows.Media.Imaging
Imports Entity = Zalnomex.Common.Vault.Models.Entity
Imports File = Zalnomex.Common.Vault.Models.File
Imports Folder = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder
Imports ChangeOrder = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder

Namespace Utils
    Public Module ExtensionMethods

#Region "Vault.Currency.Extensions"


        ''' <summary>
        ''' Wraps the array as the ByteArray's Bytes without copying it, so later changes to the
        ''' input array are visible through the wrapper.
        ''' </summary>
        <Extension()>
        Public Function ToByteArray(inputArray As Byte()) As ByteArray
            Return New ByteArray With {.Bytes = inputArray}
        End Function

        ''' <summary>
        ''' Keeps one iteration per master id, the one with the highest EntityIterationId, and
        ''' replaces the caller's variable with a new array because the parameter is ByRef; group
        ''' order follows first appearance of each master.
        ''' </summary>
        <Extension()>
        Public Sub RemoveDuplicates(ByRef ents As IEnumerable(Of FileIteration))

            ' Example: iterations 10 and 12 of master 5 plus iteration 7 of master 9 reduce to
            ' {12, 7}; sorting each group ascending and taking Last selects the highest iteration
            ' id.
            ents = ents.GroupBy(Function(x) x.EntityMasterId).ToArray.Select(Function(x) (From y In x.ToList Order By y.EntityIterationId).Last).ToArray

        End Sub

        ''' <summary>
        ''' Removes the AutocadEntities that are not provided by Inventor from the list of input entities.
        ''' </summary>
        ''' <param name="ents"></param>
        <Extension()>
        Public Sub RemoveAutocadDwgs(ByRef ents As IEnumerable(Of FileIteration))

            ' The suffix test is on the upper-cased name without a dot, so "a.dwg" and "A.DWG"
            ' both count as drawings.
            Dim dwgs = (From x In ents Where x.EntityName.ToUpper.EndsWith("DWG")).ToArray()

            If (dwgs.Any()) Then

                ' All drawing files are sent in one request for the single "Provider" property,
                ' resolved by display name or system name through ToPropertyDefinition.
                Dim props = VaultService.Instance.GetPropertyValues(dwgs, ToPropertyDefinition("Provider").ToSingleArray)

                ' A drawing counts as Inventor-made when its Provider value, upper-cased, contains
                ' "INVENTOR"; null values never match.
                Dim propInsts = (From x In props Where x.Val IsNot Nothing AndAlso x.Val.ToString().ToUpper().Contains("Inventor".ToUpper())).ToArray()

                ' Non-drawing files always survive; a drawing survives only if one of the Inventor
                ' property values belongs to it, matched by property EntityId against the file's
                ' EntityIterationId. When no drawings exist, the list is left untouched.
                ents = (From x In ents Where Not x.EntityName.ToUpper.EndsWith("DWG") OrElse (x.EntityName.ToUpper.EndsWith("DWG") AndAlso propInsts.Any(Function(y) x.EntityIterationId = y.EntityId))).ToArray()

            End If

        End Sub

        ''' <summary>
        ''' Mirror of RemoveAutocadDwgs: the same Provider lookup is used, but here
        ''' Inventor-provided drawings are dropped and all other files, drawings included, are kept.
        ''' </summary>
        <Extension()>
        Public Sub RemoveInventorDwgs(ByRef ents As IEnumerable(Of FileIteration))

            Dim dwgs = (From x In ents Where x.EntityName.ToUpper.EndsWith("DWG")).ToArray()

            If (dwgs.Any()) Then

                Dim props = VaultService.Instance.GetPropertyValues(dwgs, ToPropertyDefinition("Provider").ToSingleArray)

                Dim propInsts = (From x In props Where x.Val IsNot Nothing AndAlso x.Val.ToString().ToUpper().Contains("Inventor".ToUpper())).ToArray()

                ' The only difference from RemoveAutocadDwgs is the Not before propInsts.Any, so a
                ' drawing is kept when no Inventor value matches its iteration id.
                ents = (From x In ents Where Not x.EntityName.ToUpper.EndsWith("DWG") OrElse (x.EntityName.ToUpper.EndsWith("DWG") AndAlso Not propInsts.Any(Function(y) x.EntityIterationId = y.EntityId))).ToArray()
            End If

        End Sub

        ''' <summary>
        ''' Throws instead of returning the input when the file is already checked out, unlike
        ''' CheckIn and UndoCheckOut, which quietly return the input when there is nothing to do.
        ''' </summary>
        <Extension()>
        Public Function CheckOut(ent As FileIteration) As FileIteration

            If ent.IsCheckedOut Then Throw New Exception("File already checked out")
            Return VaultService.Instance.CheckoutFile(ent)
        End Function

        ''' <summary>
        ''' Checks in the local copy found under the work folder, re-sending the file's latest
        ''' associations so existing links are kept; a file that is not checked out comes back
        ''' unchanged, without a server call.
        ''' </summary>
        <Extension()>
        Public Function CheckIn(ent As FileIteration,
                                comment As String, Optional releaseBiased As Boolean = True) As FileIteration
            If (Not ent.IsCheckedOut) Then Return ent

            ' releaseBiased is passed straight through to GetLatestFileAssociations and only
            ' affects which associations are re-sent.
            Dim assocArray = VaultService.Instance.GetLatestFileAssociations(ent, releaseBiased)

            ' The two calls differ only in the association array (Nothing or the fetched array)
            ' and the sixth argument (False or True); classification and hidden flag are copied
            ' from the current iteration, and the path comes from ToWorkFolderFullName.
            If Not assocArray.Any() Then
                ' Default service, not checked in with attachments
                ent = VaultService.Instance.Connection.FileManager.CheckinFile(ent,
                                                                                       comment,
                                                                                       False,
                                                                                       Nothing,
                                                                                       Nothing,
                                                                                       False,
                                                                                       Nothing,
                                                                                       ent.FileClassification,
                                                                                       ent.IsHidden,
                                                                                       ent.ToWorkFolderFullName.ToFilePathAbsolute)
            Else
                ' Default service, checked in with attachments
                ent = VaultService.Instance.Connection.FileManager.CheckinFile(ent,
                                                                                       comment,
                                                                                       False,
                                                                                       CType(assocArray, FileAssocParam()),
                                                                                       Nothing,
                                                                                       True,
                                                                                       Nothing,
                                                                                       ent.FileClassification,
                                                                                       ent.IsHidden,
                                                                                       ent.ToWorkFolderFullName.ToFilePathAbsolute)

            End If

            Return ent
        End Function

        ''' <summary>
        ''' Like CheckIn, but it goes to the DocumentService by master id for content already
        ''' uploaded to the server, passes the current time as the date argument, and wraps the
        ''' returned web-service File as a new FileIteration.
        ''' </summary>
        <Extension()>
        Public Function CheckInUploaded(ent As FileIteration,
                                comment As String, Optional releaseBiased As Boolean = True) As FileIteration
            If (Not ent.IsCheckedOut) Then Return ent

            Dim latestAttachments = VaultService.Instance.GetLatestFileAssociations(ent, releaseBiased)

            ' As in CheckIn, an empty association list selects Nothing and False; otherwise the
            ' fetched associations are cast to FileAssocParam() and True is passed.
            If Not latestAttachments.Any() Then
                ' Default service, not checked in with attachments
                ent = ToFileIteration(VaultService.Instance.Connection.WebServiceManager.DocumentService.CheckinUploadedFile(ent.EntityMasterId,
                                                                                       comment,
                                                                                       False,
                                                                                       Now,
                                                                                       Nothing,
                                                                                       Nothing,
                                                                                       False,
                                                                                       Nothing,
                                                                                       ent.FileClassification,
                                                                                       ent.IsHidden,
                                                                                       Nothing))
            Else
                ' Default service, checked in with attachments
                ent = ToFileIteration(VaultService.Instance.Connection.WebServiceManager.DocumentService.CheckinUploadedFile(ent.EntityMasterId,
                                                                                       comment,
                                                                                       False,
                                                                                       Now,
                                                                                       CType(latestAttachments, FileAssocParam()),
                                                                                       Nothing,
                                                                                       True,
                                                                                       Nothing,
                                                                                       ent.FileClassification,
                                                                                       ent.IsHidden,
                                                                                       Nothing))

            End If

            Return ent
        End Function

        ''' <summary>
        ''' Returns the input unchanged when it is not checked out; otherwise it returns the
        ''' iteration the FileManager gives back, which callers should use in place of the old one.
        ''' </summary>
        <Extension()>
        Public Function UndoCheckOut(ent As FileIteration) As FileIteration
            If (Not ent.IsCheckedOut) Then Return ent
            ent = VaultService.Instance.Connection.FileManager.UndoCheckoutFile(ent, Nothing)
            Return ent
        End Function

        ''' <summary>
        ''' Splits entities into chunks.
        ''' </summary>
        ''' <param name="entities">Entities to split</param>
        ''' <param name="splitSize">Chunk size</param>
        ''' <returns>List of chunks.</returns>
        <Extension()>
        Public Function Split(entities As IEnumerable(Of IEntity), splitSize As Integer) As IEnumerable(Of IEnumerable(Of IEntity))

            ' Each element's position integer-divided by splitSize picks its chunk: five entities
            ' with size 2 give indexes 0..4, keys 0,0,1,1,2, so chunks of 2, 2 and 1 in input
            ' order. A splitSize of 0 raises a division-by-zero error once enumerated.
            Return entities.Select(Function(x, i) New With {.Index = i, .Value = x}).GroupBy(Function(x) x.Index \ splitSize).Select(Function(x) x.Select(Function(v) v.Value)).ToList()

        End Function

        ''' <summary>
        ''' Splits Strings into chunks.
        ''' </summary>
        ''' <param name="strings">Strings to split</param>
        ''' <param name="splitSize">Chunk size</param>
        ''' <returns>List of chunks.</returns>
        <Extension()>
        Public Function Split(strings As IEnumerable(Of String), splitSize As Integer) As IEnumerable(Of IEnumerable(Of String))

            ' Same chunking as the IEntity overload: seven strings with size 3 form chunks of 3, 3
            ' and 1.
            Return strings.Select(Function(x, i) New With {.Index = i, .Value = x}).GroupBy(Function(x) x.Index \ splitSize).Select(Function(x) x.Select(Function(v) v.Value)).ToList()

        End Function

#End Region

#Region "String.Extensions"

        ''' <summary>
        ''' Used by CheckIn to turn the string from ToWorkFolderFullName into the absolute path type
        ''' the FileManager expects.
        ''' </summary>
        <Extension()>
        Public Function ToFilePathAbsolute(localPath As String) As FilePathAbsolute
            Return New FilePathAbsolute(localPath)
        End Function

        <Extension()>
        Public Function ToFolderPathAbsolute(localPath As String) As FolderPathAbsolute
            Return New FolderPathAbsolute(localPath)
        End Function

        ''' <summary>
        ''' Returns Autodesk SelectionTypeId for given entityClassId.
        ''' </summary>
        ''' <param name="entityClassId">Entity class id.</param>
        ''' <returns>SelectionTypeId.</returns>
        ''' <exception cref="Exception">Custom class id not specified for custom object.</exception>
        <Extension()>
        Public Function ToSelectionTypeId(entityClassId As String, Optional customObjectId As String = Nothing) As SelectionTypeId

            Dim selectionTypeId As SelectionTypeId

            ' The four built-in class ids map to fixed selection types; any other id, including
            ' "CUSTENT", falls to the custom-object branch.
            Select Case (entityClassId)
                Case "FILE"
                    selectionTypeId = SelectionTypeId.File
                Case "FLDR"
                    selectionTypeId = SelectionTypeId.Folder
                Case "ITEM"
                    selectionTypeId = SelectionTypeId.Item
                Case "CO"
                    selectionTypeId = SelectionTypeId.ChangeOrder
                Case Else

                    ' A custom class needs its own id to build a SelectionTypeId, so null, empty
                    ' or whitespace-only values are rejected instead of creating an unnamed type.
                    If (String.IsNullOrWhiteSpace(customObjectId)) Then
                        Throw New Exception($"Custom object id not specified in extension method {NameOf(ToSelectionTypeId)}")
                    End If

                    selectionTypeId = New SelectionTypeId(customObjectId)
            End Select

            Return selectionTypeId

        End Function

        ''' <summary>
        ''' Gets definition of vault property. 
        ''' </summary>
        ''' <param name="propertyName">Either system name or display name of property.</param>
        ''' <returns>Property definition.</returns>
        <Extension()>
        Public Function ToPropertyDefinition(propertyName As String) As PropDef

            ' Display names are searched first, so a property whose display name equals another
            ' property's system name resolves to the display-name match.
            Dim matchInSystemNames = VaultService.Instance.AllPropertyDefinitions.FirstOrDefault(Function(x) x.DispName = propertyName)

            If (matchInSystemNames Is Nothing) Then
                ' Only when no display name matches is the system name tried, so "Provider" works
                ' whichever of the two it is.
                matchInSystemNames = VaultService.Instance.AllPropertyDefinitions.FirstOrDefault(Function(x) x.SysName = propertyName)
            End If

            ' An unknown name throws rather than returning Nothing, so callers such as
            ' RemoveAutocadDwgs fail at this point when the property is missing from the vault.
            If (matchInSystemNames Is Nothing) Then Throw New Exception($"Property not found in vault {propertyName}")

            Return matchInSystemNames

        End Function


#End Region

#Region "Path/Name Extensions"

        ''' <summary>
        ''' Converts local work directory path into a Vault full name.
        ''' E.g.: {C:\Projects\SomeProject} -> {$/Designs/Project}.
        ''' </summary>
        ''' <param name="workFolderPath">Work folder path.</param>
        ''' <returns>Vault full name.</returns>
        <Extension()>
        Public Function ToVaultFullName(workFolderPath As String) As String

            ' Every occurrence of the work folder is replaced, then separators are turned into
            ' slashes: with WorkFolder "C:\Work\", "C:\Work\Designs\A.ipt" becomes
            ' "$/Designs\A.ipt", then "$/Designs/A.ipt"; the last Replace collapses doubled
            ' slashes in one pass.
            Return workFolderPath.Replace(VaultService.Instance.WorkFolder, "$/").Replace("\", "/").Replace("//", "/")

        End Function

        ''' <summary>
        ''' Gets Vault full name of file entity.
        ''' E.g.: {File.ipt} -> {$/Designs/Project/File.ipt}.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <returns>Vault full name.</returns>
        <Extension()>
        Public Function ToVaultFullName(entity As FileIteration) As String

            ' Resolves the parent through FolderById on each call, so the result follows the
            ' folder's current full name rather than anything stored on the iteration.
            Dim parentFolder = VaultService.Instance.FolderById(entity.FolderId)
            Return String.Format("{0}/{1}", parentFolder.FullName, entity.EntityName)

        End Function

        ''' <summary>
        ''' Gets work folder fullname for entity.
        ''' Cannot be applied on folder.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <returns>Work folder path if folder is file entity.</returns>
        <Extension()>
        Public Function ToWorkFolderFullName(entity As FileIteration) As String
            ' The parent folder's Vault name is mapped to a local directory first, then
            ' Path.Combine appends the file name, so "$/Designs" plus "A.ipt" becomes "<work
            ' folder>\Designs\A.ipt".
            Return IO.Path.Combine(VaultService.Instance.FolderById(entity.FolderId).FullName.ToWorkFolderFullName, entity.EntityName)
        End Function

        ''' <summary>
        ''' Gets work folder path for folder.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <returns>Work folder path.</returns>
        <Extension()>
        Public Function ToWorkFolderFullName(entity As Folder) As String
            ' Folders need no name appended; their full Vault name maps directly to the local
            ' directory.
            Return entity.FullName.ToWorkFolderFullName
        End Function

        ''' <summary>
        ''' Converts Vault full name into work folder path, which can be applied on local drive.
        ''' E.g.: {$/Designs/Project/File.ipt} -> {C:\Projects\SomeProject\File.ipt}.
        ''' </summary>
        ''' <param name="entityFullVaultPath">Vault full name.</param>
        ''' <returns>Work folder path.</returns>
        <Extension()>
        Public Function ToWorkFolderFullName(entityFullVaultPath As String) As String
            ' Only the leading "$" root marker is replaced. For example, with
            ' WorkFolder "C:\Work\", "$/Designs/A.ipt" becomes "C:\Work\/Designs/A.ipt", then
            ' "C:\Work\\Designs\A.ipt", then "C:\Work\Designs\A.ipt".
            Return If(entityFullVaultPath.StartsWith("$"), VaultService.Instance.WorkFolder & entityFullVaultPath.Substring(1), entityFullVaultPath).Replace("/", "\").Replace("\\", "\")
        End Function

#End Region

#Region "ErrorCodes"


        <Extension()>
        Public Function ToErrorDescription(errorCode As String) As String
            ' Looks the code up in the configured error list and formats "Name - Description"; an
            ' unknown code is returned as it was given, so the result is never empty for a
            ' non-empty input.
            Dim errorCodeObj = ConfigurationService.ErrorCodes.FirstOrDefault(Function(x) x.Code = errorCode)
            If (errorCodeObj IsNot Nothing) Then Return $"{errorCodeObj.Name} - {errorCodeObj.Description}"
            Return errorCode
        End Function

#End Region

        <Extension()>
        Public Function ToJobParameters(parameters As ObservableCollection(Of JobParameter)) As IEnumerable(Of JobParam)

            ' Null and empty collections both give an empty sequence; otherwise each Name/Value
            ' pair becomes a JobParam with Name and Val.
            If (parameters Is Nothing OrElse Not parameters.Any()) Then Return Enumerable.Empty(Of JobParam)
            Return (From x In parameters Select New JobParam With {.Name = x.Name, .Val = x.Value}).ToArray()

        End Function

        <Extension()>
        Public Function ToTargetEntityIds(links As IEnumerable(Of Lnk)) As IEnumerable(Of Long)
            ' Null or empty input gives an empty sequence; otherwise each link contributes its
            ' ToEntId, the id of the entity it points to.
            If (links.IsNullOrEmpty) Then Return Enumerable.Empty(Of Long)
            Return (From x In links Select x.ToEntId).ToArray
        End Function

        <Extension()>
        Public Function ToIds(links As IEnumerable(Of Lnk)) As IEnumerable(Of Long)
            ' Same guard as ToTargetEntityIds, but returns the links' own ids.
            If (links.IsNullOrEmpty) Then Return Enumerable.Empty(Of Long)
            Return (From x In links Select x.Id).ToArray
        End Function

#Region "Vault Entities Conversion/Transform"

        <Extension()>
        Public Function ToFileIteration(entity As Autodesk.Connectivity.WebServices.File) As FileIteration
            Return New FileIteration(VaultService.Instance.Connection, entity)
        End Function

        ''' <summary>
        ''' Not an extension, so it is called as ToFileIteration(path); it asks for the latest file
        ''' at one full Vault path and returns Nothing when the server returns no entry.
        ''' </summary>
        Public Function ToFileIteration(vaultFullPath As String) As FileIteration
            Dim fileByVaultPath = VaultService.Instance.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(vaultFullPath.ToSingleArray).FirstOrDefault()
            If (fileByVaultPath Is Nothing) Then Return Nothing
            Return fileByVaultPath.ToFileIteration()
        End Function

        ''' <summary>
        ''' A direct CType conversion with no server call, in contrast to ToBaseItem and
        ''' ToBaseFolder, which fetch fresh copies.
        ''' </summary>
        <Extension()>
        Public Function ToBaseFile(entity As FileIteration) As Autodesk.Connectivity.WebServices.File
            ' https://help.autodesk.com/view/VAULT/2022/ENU/?guid=GUID-B0653542-1517-4627-9884-DA51975612B5
            Return CType(entity, Autodesk.Connectivity.WebServices.File)
        End Function

        <Extension()>
        Public Function ToIds(entities As IEnumerable(Of Autodesk.Connectivity.WebServices.File)) As IEnumerable(Of Long)
            Return (From x In entities Select x.Id).ToArray()
        End Function

        <Extension()>
        Public Function ToMasterIds(entities As IEnumerable(Of Autodesk.Connectivity.WebServices.File)) As IEnumerable(Of Long)
            Return (From x In entities Select x.MasterId).ToArray()
        End Function

        <Extension()>
        Public Function ToFileIds(entities As IEnumerable(Of ItemFileAssoc)) As IEnumerable(Of Long)
            Return (From x In entities Select x.CldFileId).ToArray()
        End Function

        <Extension()>
        Public Function ToFileIds(entities As IEnumerable(Of ItemAttmt)) As IEnumerable(Of Long)
            ' Flattens each item's attachment array, so an item with three attachments contributes
            ' three file ids, and an item with none contributes nothing.
            Return entities.SelectMany(Function(x) x.AttmtArray.Select(Function(x2) x2.FileId)).ToArray()
        End Function

        <Extension()>
        Public Function ToFileIterations(entities As IEnumerable(Of Autodesk.Connectivity.WebServices.File)) As IEnumerable(Of FileIteration)

            ' A null input gives an empty sequence; each web-service File is wrapped with the
            ' shared connection.
            If (entities Is Nothing) Then Return Enumerable.Empty(Of FileIteration)
            Dim files = (From x In entities Select x.ToFileIteration()).ToArray()
            Return files

        End Function

        <Extension()>
        Public Function ToItemRevision(entity As Item) As ItemRevision
            Return New ItemRevision(VaultService.Instance.Connection, entity)
        End Function

        ''' <summary>
        ''' Fetches the item again by its iteration id; First throws when the server returns
        ''' nothing.
        ''' </summary>
        <Extension()>
        Public Function ToBaseItem(entity As ItemRevision) As Item
            ' https://help.autodesk.com/view/VAULT/2021/ENU/?guid=GUID-FD410CDE-3B08-496D-90F6-DEC7E31C20F3
            Return VaultService.Instance.Connection.WebServiceManager.ItemService.GetItemsByIds(entity.EntityIterationId.ToSingleArray()).First()
        End Function

        <Extension()>
        Public Function ToBaseItems(entities As IEnumerable(Of ItemRevision)) As IEnumerable(Of Item)
            ' entities.ToIds resolves to the IEntity overload, which returns an array of iteration
            ' ids, so the CType to Long() succeeds.
            Return VaultService.Instance.Connection.WebServiceManager.ItemService.GetItemsByIds(CType(entities.ToIds(), Long()))
        End Function

        <Extension()>
        Public Function ToItemRevisions(entities As IEnumerable(Of Item)) As IEnumerable(Of ItemRevision)
            Return (From x In entities Select x.ToItemRevision()).ToArray()
        End Function

        <Extension()>
        Public Function ToLatestItemRevisions(entities As IEnumerable(Of Item)) As IEnumerable(Of ItemRevision)
            ' Re-reads every item by master id, so the results are the latest revisions even when
            ' older ones are passed in.
            Return VaultService.Instance.Connection.WebServiceManager.ItemService.GetLatestItemsByItemMasterIds(entities.Select(Function(x) x.MasterId).ToArray()).ToItemRevisions()
        End Function

        <Extension()>
        Public Function ToMasterIds(entities As IEnumerable(Of Item)) As IEnumerable(Of Long)
            Return (From x In entities Select x.MasterId).ToArray()
        End Function

        <Extension()>
        Public Function ToRevisionIds(entities As IEnumerable(Of Item)) As IEnumerable(Of Long)
            Return (From x In entities Select x.RevId).ToArray()
        End Function

        <Extension()>
        Public Function ToIds(entities As IEnumerable(Of Item)) As IEnumerable(Of Long)
            Return (From x In entities Select x.Id).ToArray()
        End Function

        <Extension()>
        Public Function ToFolder(entity As Autodesk.Connectivity.WebServices.Folder) As Folder
            Return New Folder(VaultService.Instance.Connection, entity)
        End Function


        ''' <summary>
        ''' Re-reads the folder from the server by Id instead of converting the wrapper in memory.
        ''' </summary>
        <Extension()>
        Public Function ToBaseFolder(entity As Folder) As Autodesk.Connectivity.WebServices.Folder
            ' https://help.autodesk.com/view/VAULT/2021/ENU/?guid=GUID-D611EF9A-3992-41BF-A284-AF99BE776DD0
            Return VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFolderById(entity.Id)
        End Function

        <Extension()>
        Public Function ToFolders(entities As IEnumerable(Of Autodesk.Connectivity.WebServices.Folder)) As IEnumerable(Of Folder)
            Return (From x In entities Select x.ToFolder()).ToArray
        End Function

        <Extension()>
        Public Function ToCustomObject(entity As CustEnt) As CustomObject
            Return New CustomObject(VaultService.Instance.Connection, entity)
        End Function
        ''' <summary>
        ''' Casts to BaseCustomEntity.
        ''' </summary>
        ''' <returns>Base custom entity.</returns>
        <Extension()>
        Public Function ToBaseCustomObject(entity As CustomObject) As CustEnt
            ' https://help.autodesk.com/view/VAULT/2021/ENU/?guid=GUID-71CBD064-8A6D-4569-86BD-E7178A92C192
            Return VaultService.Instance.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(entity.EntityIterationId.ToSingleArray()).First()
        End Function

        <Extension()>
        Public Function ToCustomObjects(entities As IEnumerable(Of CustEnt)) As IEnumerable(Of CustomObject)
            Return (From x In entities Select x.ToCustomObject()).ToArray
        End Function

        <Extension()>
        Public Function ToChangeOrder(entity As Autodesk.Connectivity.WebServices.ChangeOrder) As ChangeOrder
            Return New ChangeOrder(VaultService.Instance.Connection, entity)
        End Function

        ''' <summary>
        ''' Fetches the change order by iteration id; First throws if the server returns none.
        ''' </summary>
        <Extension()>
        Public Function ToBaseChangeOrder(entity As ChangeOrder) As Autodesk.Connectivity.WebServices.ChangeOrder
            ' https://help.autodesk.com/view/VAULT/2019/ENU/?guid=GUID-E9F3FF8C-9C22-44D8-AF7C-3EC814D765EA
            Return VaultService.Instance.Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(entity.EntityIterationId.ToSingleArray()).First()
        End Function

        <Extension()>
        Public Function ToChangeOrders(entities As IEnumerable(Of Autodesk.Connectivity.WebServices.ChangeOrder)) As IEnumerable(Of ChangeOrder)
            Return (From x In entities Select x.ToChangeOrder()).ToArray()
        End Function

        <Extension()>
        Public Function ToFileIteration(entity As IEntity) As FileIteration
            ' A direct cast, so an IEntity that is not a FileIteration raises
            ' InvalidCastException; the cast-only overloads below for ItemRevision, Folder,
            ' CustomObject and ChangeOrder follow the same rule.
            Return CType(entity, FileIteration)
        End Function

        <Extension()>
        Public Function ToBaseFile(entity As IEntity) As Autodesk.Connectivity.WebServices.File
            ' Converts in two steps, IEntity to FileIteration and then to the web-service File, so
            ' non-file entities fail at the first cast.
            Return CType(entity.ToFileIteration, Autodesk.Connectivity.WebServices.File)
        End Function

        <Extension()>
        Public Function ToBaseFiles(entities As IEnumerable(Of FileIteration)) As IEnumerable(Of Autodesk.Connectivity.WebServices.File)
            Dim files As New List(Of Autodesk.Connectivity.WebServices.File)
            ' Declaring the loop variable as the web-service File makes For Each convert each
            ' FileIteration as it is enumerated.
            For Each entity As Autodesk.Connectivity.WebServices.File In entities
                files.Add(entity)
            Next
            Return files.ToArray
        End Function

        <Extension()>
        Public Function ToBaseFolder(entity As IEntity) As Autodesk.Connectivity.WebServices.Folder
            ' Looks up the folder using the entity's EntityIterationId as the folder id.
            Return VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFolderById(entity.EntityIterationId)
        End Function

        <Extension()>
        Public Function ToBaseItem(entity As IEntity) As Autodesk.Connectivity.WebServices.Item
            Return VaultService.Instance.Connection.WebServiceManager.ItemService.GetItemsByIds(entity.EntityIterationId.ToSingleArray()).First()
        End Function

        <Extension()>
        Public Function ToFileIterations(entities As IEnumerable(Of IEntity)) As IEnumerable(Of FileIteration)
            Return (From x In entities Select x.ToFileIteration).ToArray()
        End Function

        <Extension()>
        Public Function ToItemRevision(entity As IEntity) As ItemRevision
            Return CType(entity, ItemRevision)
        End Function

        <Extension()>
        Public Function ToItemRevisions(entities As IEnumerable(Of IEntity)) As IEnumerable(Of ItemRevision)
            Return (From x In entities Select x.ToItemRevision()).ToArray()
        End Function

        <Extension()>
        Public Function ToIEntities(entities As IEnumerable(Of FileIteration)) As IEnumerable(Of IEntity)
            Return (From x In entities Select CType(x, IEntity)).ToArray()
        End Function

        <Extension()>
        Public Function ToIEntities(entities As IEnumerable(Of ItemRevision)) As IEnumerable(Of IEntity)
            Return (From x In entities Select CType(x, IEntity)).ToArray()
        End Function

        <Extension()>
        Public Function ToFolder(entity As IEntity) As Folder
            Return CType(entity, Folder)
        End Function

        <Extension()>
        Public Function ToCustomObject(entity As IEntity) As CustomObject
            Return CType(entity, CustomObject)
        End Function

        <Extension()>
        Public Function ToChangeOrder(entity As IEntity) As ChangeOrder
            Return CType(entity, ChangeOrder)
        End Function

        ''' <summary>
        ''' Gets all entities, which had conditions met.
        ''' </summary>
        ''' <param name="entities">Entities.</param>
        ''' <returns>Entities which met conditions</returns>
        <Extension()>
        Public Function ToConditionMetEntities(entities As Dictionary(Of IEntity, Boolean)) As IEnumerable(Of IEntity)

            ' Returns the keys whose flag is True, in dictionary enumeration order.
            Return (From x In entities Where x.Value Select x.Key).ToArray

        End Function

        ''' <summary>
        ''' Gets all entities, which had conditions NOT met.
        ''' </summary>
        ''' <param name="entities">Entities.</param>
        ''' <returns>Entities which did NOT meet conditions</returns>
        <Extension()>
        Public Function ToConditionNotMetEntities(entities As Dictionary(Of IEntity, Boolean)) As IEnumerable(Of IEntity)

            ' The complement of ToConditionMetEntities: keys whose flag is False.
            Return (From x In entities Where Not x.Value Select x.Key).ToArray

        End Function

        ''' <summary>
        ''' Checks if entity is locked.
        ''' </summary>
        ''' <param name="entity">Entity to check.</param>
        ''' <exception cref="Exception">Vault service exceptions.</exception>
        ''' <returns>True if entity is locked.</returns>
        <Extension()>
        Public Function IsLocked(entity As IEntity) As Boolean

            ' Dispatches on the server class id: files, folders and items answer from the wrapper
            ' already in memory, while custom objects and change orders are re-read from the
            ' server by iteration id.
            Select Case (entity.EntityClass.ServerId)

                Case "FILE"
                    Return entity.ToFileIteration.IsLocked

                Case "FLDR"
                    Return entity.ToFolder.Locked

                Case "ITEM"
                    Return entity.ToItemRevision.Locked

                Case "CUSTENT"
                    ' One web-service call per entity; First throws if the id returns nothing.
                    Return VaultService.Instance.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(entity.EntityIterationId.ToSingleArray()).First().Locked

                Case "CO"
                    Return VaultService.Instance.Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(entity.EntityIterationId.ToSingleArray()).First().Locked

                Case Else
                    ' Any class id outside the five handled ones throws.
                    Throw New Exception("Unsupported entity class id for Category extension")

            End Select

        End Function

        ''' <summary>
        ''' Gets an Entity category.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <exception cref="Exception">Vault service exceptions.</exception>
        ''' <returns>Category value.</returns>
        <Extension()>
        Public Function Category(entity As IEntity) As EntityCategory

            ' Every supported class reads Category from its wrapper after a cast, so no server
            ' call happens here; unknown class ids throw.
            Select Case (entity.EntityClass.ServerId)

                Case "FILE"
                    Return entity.ToFileIteration.Category

                Case "FLDR"
                    Return entity.ToFolder.Category

                Case "ITEM"
                    Return entity.ToItemRevision.Category

                Case "CUSTENT"
                    Return entity.ToCustomObject.Category

                Case "CO"
                    Return entity.ToChangeOrder.Category

                Case Else
                    Throw New Exception("Unsupported entity class id for Category extension")

            End Select

        End Function

        ''' <summary>
        ''' Module-level cache keyed by category name, shared by all callers and never cleared, so
        ''' each distinct name costs one icon fetch and bitmap conversion per process.
        ''' </summary>
        Private Property _categoryIcon As New Dictionary(Of String, BitmapImage)

        ''' <summary>
        ''' Gets an Entity category icon.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <exception cref="Exception">Vault service exceptions.</exception>
        ''' <returns>Category icon.</returns>
        <Extension()>
        Public Function CategoryIcon(entity As IEntity) As BitmapImage

            ' The name, not the id, is the cache key, so entities of different classes whose
            ' categories share a name receive the same cached icon.
            Dim categoryName = entity.Category().Name

            If Not _categoryIcon.ContainsKey(categoryName) Then

                ' A category with id -1 takes the fallback branch below instead of asking for its
                ' own icon.
                If (entity.Category.ID <> -1) Then

                    Dim icon = VaultService.Instance.GetCategoryIcon(entity.Category(), entity.EntityClass.ServerId)

                    _categoryIcon.Add(categoryName, New Bitmap(icon).ToBitmapImage)

                Else

                    ' The fallback uses the file category named "Base" and caches its icon under
                    ' the entity's own category name, so later lookups for that name reuse it.
                    Dim cat = VaultService.Instance.Categories("FILE").FirstOrDefault(Function(x) x.Name = "Base")

                    Dim icon = VaultService.Instance.GetCategoryIcon(cat)

                    _categoryIcon.Add(categoryName, New Bitmap(icon).ToBitmapImage)

                End If
            End If

            ' By this point the key is in the cache, either from an earlier call or from one of
            ' the branches above.
            Return _categoryIcon(categoryName)

        End Function

        <Extension()>
        Public Function Thumbnail(entity As IEntity) As BitmapImage

            ' Requests a 200 by 200 thumbnail; a missing thumbnail gives Nothing to the caller
            ' instead of throwing.
            Dim thumbnailImage = VaultService.Instance.GetThumbnail(entity, 200, 200)

            If (thumbnailImage IsNot Nothing) Then
                ' Returning inside the Using blocks still disposes both the source image and the
                ' intermediate Bitmap after ToBitmapImage has produced the result.
                Using thumbnailImage
                    Using thumbnailBitmap = New Bitmap(thumbnailImage)
                        Return thumbnailBitmap.ToBitmapImage
                    End Using
                End Using
            Else
                Return Nothing
            End If

        End Function

        <Extension()>
        Public Function TypeIcon(entity As IEntity) As BitmapImage

            ' Wraps the small shell icon in a Bitmap that is disposed once it has been converted
            ' to a BitmapImage.
            Using typeBitmap = New Bitmap(VaultService.Instance.GetEntityIcon(entity, ShellIconSize.SmallIcons))
                Return typeBitmap.ToBitmapImage
            End Using

        End Function

        <Extension()>
        Public Function StateIcon(entity As FileIteration) As BitmapImage

            ' Same pattern as TypeIcon, but for the file-state icon, so it only accepts
            ' FileIteration.
            Using stateBitmap = New Bitmap(VaultService.Instance.GetEntityStateIcon(entity, ShellIconSize.SmallIcons))
                Return stateBitmap.ToBitmapImage
            End Using

        End Function

        <Extension()>
        Public Function ToIds(entities As IEnumerable(Of IEntity)) As IEnumerable(Of Long)
            ' Returns iteration ids; use ToMasterIds when ids must stay stable across versions.
            Return (From x In entities Select x.EntityIterationId).ToArray()
        End Function

        <Extension()>
        Public Function ToMasterIds(entities As IEnumerable(Of IEntity)) As IEnumerable(Of Long)
            Return (From x In entities Select x.EntityMasterId).ToArray()
        End Function

        <Extension()>
        Public Function ToItemIds(entities As IEnumerable(Of ItemAssoc)) As IEnumerable(Of Long)
            Return (From x In entities Select x.CldItemID).ToArray()
        End Function

#End Region

        <Extension()>
        Public Function ToDisplayName(propertyInstance As PropInst) As String

            Dim dispName As String

            ' First throws when the instance's PropDefId is absent from the cached definitions;
            ' ToSystemName and ToPropertyDefinition below follow the same rule.
            dispName = (From x In VaultService.Instance.AllPropertyDefinitions Where x.Id = propertyInstance.PropDefId).First.DispName

            Return dispName
        End Function

        <Extension()>
        Public Function ToSystemName(propertyInstance As PropInst) As String

            Dim sysName As String

            sysName = (From x In VaultService.Instance.AllPropertyDefinitions Where x.Id = propertyInstance.PropDefId).First.SysName

            Return sysName
        End Function

        <Extension()>
        Public Function ToPropertyDefinition(propertyInstance As PropInst) As PropDef


            Dim propdef As PropDef

            propdef = (From x In VaultService.Instance.AllPropertyDefinitions Where x.Id = propertyInstance.PropDefId).First

            Return propdef
        End Function


        <Extension()>
        Public Function ToDistinct(ByRef entities As IEnumerable(Of FileIteration)) As IEnumerable(Of FileIteration)

            ' Because both parameters are ByRef, the caller's variable is replaced by the
            ' de-duplicated array as well as returned.
            entities.RemoveDuplicates()

            Return entities

        End Function

        <Extension()>
        Public Function DeleteUnconditional(entity As FileIteration) As Boolean

            ' Removes the file's master from its folder by master id and folder id; it returns
            ' True on success.
            Try
                VaultService.Instance.Connection.WebServiceManager.DocumentService.DeleteFileFromFolderUnconditional(entity.EntityMasterId, entity.FolderId)
                Return True
            Catch ex As Exception
                ' A bare Throw rethrows the original exception with its stack trace, so failures
                ' reach the caller and the method never returns False.
                Throw
            End Try

        End Function


        <Extension()>
        Public Function ToIds(propertyDefinitions As IEnumerable(Of PropDef)) As IEnumerable(Of Long)

            Return (From x In propertyDefinitions Select x.Id).ToArray()
        End Function

        <Extension()>
        Public Function ToFileIds(fileAssocLites As IEnumerable(Of FileAssocLite)) As IEnumerable(Of Long)

            ' Null or empty input gives an empty sequence; otherwise each association's child file
            ' id is returned.
            If fileAssocLites IsNot Nothing AndAlso fileAssocLites.Any() Then
                Return (From x In fileAssocLites Select x.CldFileId).ToArray
            Else
                Return Enumerable.Empty(Of Long)
            End If

        End Function

        <Extension()>
        Public Function ToParentFileIds(fileAssocLites As IEnumerable(Of FileAssocLite)) As IEnumerable(Of Long)

            ' Unlike ToFileIds, there is no null check, so the input must not be Nothing; each
            ' association's parent file id is returned.
            Return (From x In fileAssocLites Select x.ParFileId).ToArray()

        End Function

        ''' <summary>
        ''' Gets latest version of Entity.
        ''' </summary>
        ''' <param name="entity">Entity.</param>
        ''' <returns>Latest version of entity.</returns>
        <Extension()>
        Public Function ToLatestVersion(entity As IEntity) As IEntity

            ' Files and items are re-read by master id to get their newest version; the other
            ' supported classes are returned as given, and unknown class ids throw.
            Select Case (entity.EntityClass.ServerId)

                Case "FILE"
                    ' The latest file is taken by master id, so passing any older iteration gives
                    ' the same result.
                    Return VaultService.Instance.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(entity.EntityMasterId).ToFileIteration()

                Case "FLDR"
                    Return entity

                Case "CUSTENT"

                    ' Custom Objects do not have iterations, they have modifications (-1 revision)
                    Return entity

                Case "ITEM"

                    Return VaultService.Instance.Connection.WebServiceManager.ItemService.GetLatestItemByItemMasterId(entity.EntityMasterId).ToItemRevision()

                Case "CO"

                    ' No such iterations for ChangeOrders
                    Return entity

                Case Else
                    Throw New Exception($"Unknown EntityClassId {entity.EntityClass.ServerId}")
            End Select

        End Function

        <Extension()>
        Public Function ToFile(entity As Entity) As File
            ' A direct cast, so it throws when the Entity is not a File model.
            Return CType(entity, File)
        End Function

        <Extension()>
        Public Function ToEntity(entity As IEntity, Optional typeIcon As Image = Nothing, Optional stateIcon As Image = Nothing, Optional informationIcon As Image = Nothing, Optional parentEntity As Entity = Nothing) As Entity

            ' Files become File models, which take the state icon; every other class becomes a
            ' plain Entity, and stateIcon is ignored.
            Select Case (entity.EntityClass.ServerId)

                Case "FILE"

                    Dim shellFile = New File(entity, typeIcon, stateIcon, informationIcon)

                    If (parentEntity IsNot Nothing) Then
                        ' A child inherits the parent's Reverse flag, so a tree built from a
                        ' reversed parent stays reversed.
                        shellFile.Reverse = parentEntity.Reverse
                        If (TypeOf (parentEntity) Is File) Then
                            ' VersionGatheringOption is copied only when the parent is itself a
                            ' File; a non-file parent leaves the new File's default in place.
                            shellFile.VersionGatheringOption = parentEntity.ToFile.VersionGatheringOption
                        End If
                    End If

                    Return shellFile


                Case Else

                    ' Non-file entities get only the type and information icons.
                    Dim shellEntity = New Entity(entity, typeIcon, informationIcon)

                    If (parentEntity IsNot Nothing) Then
                        shellEntity.Reverse = parentEntity.Reverse
                    End If

                    Return shellEntity

            End Select
        End Function

    End Module
End Namespace
