' Gathers Vault item-to-file links, item attachments, file checkouts, lock checks, folder ancestry
' and navigation targets, mostly by calling the web services on Connection and wrapping the
' results as framework entities. GetItemAttachmentRelations groups an item's file associations by
' parent item, passes every linked file to GetFileAttachmentRelations, then regroups those file
' relations under each item. GetItemLatestFiles builds on GetItemFileIds, which merges linked
' files with attached files. The three GetFoldersInPath overloads all end in the Folder version,
' which climbs parent ids up to the root.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports ACW = Autodesk.Connectivity.WebServices
Imports AkpWeb = Autodesk.Connectivity.WebServices
Imports DEF = Autodesk.DataManagement.Client.Framework
Imports VDF = Autodesk.DataManagement.Client.Framework.Vault
Imports VltForms = Autodesk.DataManagement.Client.Framework.Vault.Forms
Namespace Services
Partial Public Class VaultService
#Region "Attachment Relations"
    ''' <summary>
    ''' Returns one AttachmentRelation for each selected item that has at least one linked file;
    ''' items with no associations get no entry, and if no item has any linked file the list is
    ''' empty. The parent is found by matching EntityIterationId to ParItemId, so First throws if
    ''' the service reports an item that was not in the selection.
    ''' </summary>
    Public Function GetItemAttachmentRelations(ByVal selectedEntities As IEnumerable(Of IEntity), ByVal validateState As Boolean, ByVal validateRevision As Boolean) As List(Of AttachmentRelation)
        Dim results = New List(Of AttachmentRelation)
        Dim relations = Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(selectedEntities.ToIds, ItemFileLnkTypOpt.Primary Or ItemFileLnkTypOpt.PrimarySub Or ItemFileLnkTypOpt.Secondary Or ItemFileLnkTypOpt.SecondarySub Or ItemFileLnkTypOpt.StandardComponent Or ItemFileLnkTypOpt.Tertiary)
        ' Each group holds one parent item id and all of its association rows under Files.
        Dim groups = From relation In relations Group By relation.ParItemId Into Files = Group
        ' Ids are not de-duplicated, so a file linked to two selected items appears twice in the
        ' lookup.
        Dim fileIds = groups.SelectMany(Function(x) x.Files.Select(Function(x2) x2.CldFileId)).ToArray
        If fileIds.IsNullOrEmpty Then Return results
        Dim fileIterations = Connection.WebServiceManager.DocumentService.GetFilesByIds(fileIds).ToFileIterations
        Dim allRelations = GetFileAttachmentRelations(fileIterations, validateState, validateRevision)
        For Each g In groups
            Dim newRelation As New AttachmentRelation With {
            .Parent = selectedEntities.First(Function(x) x.EntityIterationId = g.ParItemId)}
            ' Maps each association's child file id back to the FileIteration fetched above; First
            ' throws if the service returned no file for that id.
            Dim groupFiles = g.Files.Select(Function(x) fileIterations.First(Function(x2) x2.EntityIterationId = x.CldFileId)).ToArray
            ' Flattens the attachments of every file relation whose parent is one of this item's
            ' files, e.g. files A (2 attachments) and B (1) give the item 3 attachments.
            newRelation.Attachments = allRelations.Where(Function(x) groupFiles.Contains(x.Parent)).SelectMany(Function(x) x.Attachments).ToList
            results.Add(newRelation)
        Next
        Return results
    End Function

#End Region
#Region "Files"
    ''' <summary>
    ''' Reads the "ParentItemId" job parameter; when it is absent FirstOrDefault yields a default
    ''' pair whose Key is empty, so Nothing is returned instead of an exception.
    ''' </summary>
    Public Function GetParentItemByJob(ByVal job As IJob, ByVal getLatestVersion As Boolean) As IEntity
        Dim param = job.Params.FirstOrDefault(Function(x) x.Key = "ParentItemId")
        If Not String.IsNullOrEmpty(param.Key) Then
            ' Any failure here, from a value that is not numeric to an unknown id, is replaced by
            ' one generic exception that does not carry the original as its inner exception.
            Try
                Dim item = Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {param.Value}).First
                ' Swaps the stored revision for the newest revision of the same item master.
                If getLatestVersion Then item = Connection.WebServiceManager.ItemService.GetLatestItemByItemMasterId(item.MasterId)
                Return item.ToItemRevision
            Catch ex As Exception
                Throw New Exception("Failed to get parent item, parent item id in job not valid")
            End Try
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A file that is already checked out is returned unchanged; otherwise it is acquired with
    ''' checkout into the folder of its working-folder path, and the refreshed iteration from the
    ''' first acquisition result is returned.
    ''' </summary>
    Public Function CheckoutFile(ByVal ent As FileIteration) As FileIteration
        If ent.IsCheckedOut = False Then
            Dim downloadFileSettings As New AcquireFilesSettings(Connection, True)
            downloadFileSettings.AddFileToAcquire(ent, AcquireFilesSettings.AcquisitionOption.Checkout)
            downloadFileSettings.LocalPath = Path.GetDirectoryName(ent.ToWorkFolderFullName).ToFolderPathAbsolute
            Dim coFile As FileAcquisitionResult = Connection.FileManager.AcquireFiles(downloadFileSettings).FileResults.First
            Return coFile.NewFileIteration
        Else
            Return ent
        End If
    End Function
    ''' <summary>
    ''' No file ids means no DocumentService call and an empty sequence; otherwise each id is
    ''' resolved to the latest version of that file.
    ''' </summary>
    Public Function GetItemLatestFiles(ByVal items As IEnumerable(Of IEntity)) As IEnumerable(Of FileIteration)
        Dim fileIds = GetItemFileIds(items.ToIds)
        If fileIds.Any Then
            Return Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(fileIds).ToFileIterations
        Else
            Return Enumerable.Empty(Of FileIteration)()
        End If
    End Function
    ''' <summary>
    ''' Merges the files linked to the items with their attached files, in that order; the same id
    ''' can appear more than once.
    ''' </summary>
    Public Function GetItemFileIds(ByVal itemIds As IEnumerable(Of Long)) As IEnumerable(Of Long)
        Dim files As New List(Of Long)
        files.AddRange(Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(itemIds, ItemFileLnkTypOpt.Primary Or ItemFileLnkTypOpt.PrimarySub Or ItemFileLnkTypOpt.Secondary Or ItemFileLnkTypOpt.SecondarySub Or ItemFileLnkTypOpt.StandardComponent Or ItemFileLnkTypOpt.Tertiary).Select(Function(b) b.CldFileId))
        Dim attachments = Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(itemIds)
        ' Skips both a null result and items whose attachment array is null.
        If Not attachments Is Nothing Then
            For Each itemAttmt In attachments
                If Not itemAttmt.AttmtArray Is Nothing Then
                    For Each fileAttm In itemAttmt.AttmtArray
                        files.Add(fileAttm.FileId)
                    Next
                End If
            Next
        End If
        Return files.ToArray
    End Function
    ''' <summary>
    ''' Looks only at primary links and returns the latest version of the first linked file, or
    ''' Nothing when the item has no primary link.
    ''' </summary>
    Public Function GetItemPrimaryFile(ByVal itemid As Long) As FileIteration
        Dim links = Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(
            New Long() {itemid}, ACW.ItemFileLnkTypOpt.Primary)
        If Not links.IsNullOrEmpty Then
            Return Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(
                links.ToFileIds).First.ToFileIteration
        Else
            Return Nothing
        End If
    End Function
    Public Function ItemNeedsUpdate(ByVal ent As ItemRevision) As Boolean
        ' The system name is turned into its display name before the lookup; the result is True
        ' only when that property value equals 0.
        Return GetPropertyValue(ent, "FileLinkState".ToPropertyDefinition.DispName).Val = 0
    End Function
#End Region
    ''' <summary>
    ''' The class of the first entity decides how every entity is cast, so an empty sequence throws
    ''' in First. A class not listed leaves the result False.
    ''' </summary>
    Public Function IsLocked(ByVal ents As IEnumerable(Of IEntity), ByVal raiseError As Boolean) As Boolean
        Dim msg As String = "Entity(s) locked"
        Dim entLocked = False
        Select Case ents.First.EntityClass.ServerId
            Case "FILE"
                entLocked = ents.Any(Function(ent) CType(ent, FileIteration).IsLocked = True)
            Case "FLDR"
                entLocked = ents.Any(Function(ent) CType(ent, VDF.Currency.Entities.Folder).Locked = True)
            Case "ITEM"
                entLocked = ents.Any(Function(ent) CType(ent, ItemRevision).Locked = True)
            Case "CUSTENT"
                ' Custom entities are fetched again from the server to read their Locked flag.
                Dim customEntities = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(ents.Select(Function(ce) ce.EntityIterationId).ToArray)
                ' Evaluates to True when any fetched custom entity is locked.
                entLocked = ents.Any(Function(ent) customEntities.Any(Function(ce) ce.Locked = True))
        End Select
        If entLocked AndAlso raiseError Then Throw New Exception(msg)
        Return entLocked
    End Function

    ''' <summary>
    ''' Never returns Nothing, so callers can enumerate the result directly.
    ''' </summary>
    Public Function GetCustomObjectDefinitions() As IEnumerable(Of CustEntDef)
        Dim defs = Connection.WebServiceManager.CustomEntityService.GetAllCustomEntityDefinitions
        If defs Is Nothing Then
            Return Enumerable.Empty(Of CustEntDef)()
        Else
            Return defs
        End If
    End Function

    Public Function GetFoldersInPath(ByVal folder As ACW.Folder, Optional ByVal includeRootFolder As Boolean = True) As IEnumerable(Of VDF.Currency.Entities.Folder)
        Return GetFoldersInPath(New VDF.Currency.Entities.Folder(Connection, folder), includeRootFolder)
    End Function
    Public Function GetFoldersInPath(ByVal folder As IEntity, Optional ByVal includeRootFolder As Boolean = True) As IEnumerable(Of VDF.Currency.Entities.Folder)
        Return GetFoldersInPath(folder.ToFolder, includeRootFolder)
    End Function
    ''' <summary>
    ''' Adds the start folder, then fetches each parent with one server call per level until
    ''' ParentId is -1. Reversing puts the root first, e.g. $/A/B gives [$, A, B], or [A, B] when
    ''' includeRootFolder is False.
    ''' </summary>
    Public Function GetFoldersInPath(ByVal folder As VDF.Currency.Entities.Folder, Optional ByVal includeRootFolder As Boolean = True) As IEnumerable(Of VDF.Currency.Entities.Folder)
        Dim folders As New List(Of VDF.Currency.Entities.Folder)
        folders.Add(folder)
        If folder.ParentId <> -1 Then
            Do
                folder = Connection.FolderManager.GetFoldersByIds(New Long() {folder.ParentId}).First.Value
                folders.Add(folder)
            Loop Until folder.ParentId = -1
        End If
        folders.Reverse()
        ' Drops the first entry, which after reversing is the root folder.
        If includeRootFolder = False AndAlso folders.Any Then folders.RemoveAt(0)
        Return folders.ToArray
    End Function
    ''' <summary>
    ''' Builds a LocationContext for navigation from the entity class; classes other than the five
    ''' handled yield Nothing.
    ''' </summary>
    Public Function GotToLocation(ByVal ent As IEntity) As LocationContext
        Select Case ent.EntityClass.ServerId
            Case "FILE"
                ' The file's folder is fetched so its full path can prefix the file name.
                Dim folder = Connection.FolderManager.GetFoldersByIds(CType(ent, FileIteration).FolderId.ToSingleArray).Values.First
                ' The location is the folder's full name and the file name joined with "/".
                Return New LocationContext(Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.File, folder.FullName & "/" & CType(ent, FileIteration).EntityName)
            Case "ITEM"
                Return New LocationContext(Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.Item, CType(ent, ItemRevision).ItemNumber)
            Case "FLDR"
                Return New LocationContext(Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.Folder, CType(ent, VDF.Currency.Entities.Folder).FullName)
            Case "CO"
                Return New LocationContext(Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.ChangeOrder, CType(ent, VDF.Currency.Entities.ChangeOrder).Number)
            Case "CUSTENT"
                ' The definition is matched on the entity class name and gives the selection type
                ' id; the custom entity's number becomes the location.
                Dim customEntDef = CustomEntityDefinitions.FirstOrDefault(Function(x) x.Name = ent.EntityClass.Name)
                Dim customEntity = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(New Long() {ent.EntityIterationId}).First
                Dim ceTypeId = New SelectionTypeId(customEntDef.Name)
                Return New LocationContext(ceTypeId, customEntity.Num)
            Case Else
                Return Nothing
        End Select
    End Function
End Class
End Namespace
