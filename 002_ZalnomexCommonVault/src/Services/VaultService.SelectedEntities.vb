' Turns the Vault Explorer selection passed to command and selection-changed handlers into
' framework entity objects such as folders, file iterations, item revisions, change orders and
' custom objects. Each entity is fetched through the managers or web services of Me.Connection,
' which the partial VaultService class must already have set. Other helpers check through a
' property lookup whether files are linked to an item. They also reset the life cycle and revision
' settings of files in one batch call each through the document service extensions.
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports Zalnomex.Common.Utils.ExtensionMethods

Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Services.Connection

Namespace Services
    Partial Public Class VaultService

#Region "GetSelectedEntity"

        Public Function GetSelectedEntity(e As CommandItemEventArgs) As IEntity
            ' Only the first selected object is resolved, and an Id of -1 counts as no real
            ' selection. An empty selection, a null selection or a -1 Id falls through to the
            ' Nothing at the end of the method.
            If e.Context.CurrentSelectionSet IsNot Nothing AndAlso e.Context.CurrentSelectionSet.Any AndAlso e.Context.CurrentSelectionSet.First.Id <> -1 Then
                Select Case e.Context.CurrentSelectionSet.First.TypeId
                    Case SelectionTypeId.Folder
                        Return Me.Connection.FolderManager.GetFoldersByIds({e.Context.CurrentSelectionSet.First.Id}).First.Value
                    Case SelectionTypeId.File
                        ' The file is looked up by master id, so the result is the latest version
                        ' of the file rather than any particular version the user may be viewing.
                        Return Me.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(e.Context.CurrentSelectionSet.First.Id).ToFileIteration()
                    Case SelectionTypeId.Item
                        ' Here the selected id is used as an item iteration id, while
                        ' GetSelectedEntities passes item ids to ItemService.GetItemsByIds.
                        Return Me.Connection.ItemManager.GetItemsByIterationId({e.Context.CurrentSelectionSet.First.Id}).First.Value
                    Case SelectionTypeId.ChangeOrder
                        Return Me.Connection.ChangeOrderManager.GetChangeOrdersByIds({e.Context.CurrentSelectionSet.First.Id}).First.Value
                    ' Every type id other than folder, file, item and change order is treated as a
                    ' custom object id.
                    Case Else
                        Return Me.Connection.CustomObjectManager.GetCustomObjectsByIds({e.Context.CurrentSelectionSet.First.Id}).First.Value
                End Select
            End If

            Return Nothing
        End Function

        Public Function GetSelectedEntities(e As CommandItemEventArgs) As IEnumerable(Of IEntity)
            If e.Context.CurrentSelectionSet IsNot Nothing AndAlso e.Context.CurrentSelectionSet.Any Then
                Dim lstEntities As New List(Of IEntity)
                ' Each call returns entities of only one type, chosen in the order folder, file,
                ' item, change order. For example, a selection of folder 5 and file 12 takes the
                ' first branch and returns only folder 5.
                If (e.Context.CurrentSelectionSet.Any(Function(x) x.TypeId = SelectionTypeId.Folder)) Then
                    lstEntities.AddRange(Me.Connection.FolderManager.GetFoldersByIds(e.Context.CurrentSelectionSet.Where(Function(x) x.TypeId = SelectionTypeId.Folder).Select(Function(x) x.Id).ToArray()).Values.ToArray)
                ElseIf (e.Context.CurrentSelectionSet.Any(Function(x) x.TypeId = SelectionTypeId.File)) Then
                    lstEntities.AddRange(Me.Connection.WebServiceManager.DocumentService.GetLatestFilesByMasterIds(e.Context.CurrentSelectionSet.Where(Function(x) x.TypeId = SelectionTypeId.File).Select(Function(x) x.Id).ToArray()).ToArray().ToFileIterations())
                ElseIf (e.Context.CurrentSelectionSet.Any(Function(x) x.TypeId = SelectionTypeId.Item)) Then
                    lstEntities.AddRange(Me.Connection.WebServiceManager.ItemService.GetItemsByIds(e.Context.CurrentSelectionSet.Where(Function(x) x.TypeId = SelectionTypeId.Item).Select(Function(x) x.Id).ToArray()).ToArray.ToLatestItemRevisions())
                ElseIf (e.Context.CurrentSelectionSet.Any(Function(x) x.TypeId = SelectionTypeId.ChangeOrder)) Then
                    lstEntities.AddRange(Me.Connection.ChangeOrderManager.GetChangeOrdersByIds(e.Context.CurrentSelectionSet.Where(Function(x) x.TypeId = SelectionTypeId.ChangeOrder).Select(Function(x) x.Id).ToArray()).Values.ToArray)
                Else
                    ' Unlike the other branches, this fallback passes every selected id without
                    ' filtering by type.
                    lstEntities.AddRange(Me.Connection.CustomObjectManager.GetCustomObjectsByIds(e.Context.CurrentSelectionSet.Select(Function(x) x.Id).ToArray()).Values.ToArray)
                End If


                ' The result is returned as an array, while a null or empty selection returns
                ' Nothing instead of an empty collection.
                Return lstEntities.ToArray()
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' This overload switches on the entity class id string of the single selected object
        ''' rather than on a SelectionTypeId.
        ''' </summary>
        Public Function GetSelectedEntity(e As SelectionChangedEventArgs) As IEntity
            If e.Context.SelectedObject IsNot Nothing Then
                Select Case e.Context.SelectedObject.TypeId.EntityClassId
                    Case "FLDR"
                        Return Me.Connection.FolderManager.GetFoldersByIds({e.Context.SelectedObject.Id}).First.Value
                    Case "FILE"
                        Return New FileIteration(Me.Connection, Me.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(e.Context.SelectedObject.Id))
                    Case "ITEM"
                        ' The item is resolved by using the object's Label as the item number, not
                        ' by its Id, and the latest item with that number is returned.
                        Return Me.Connection.WebServiceManager.ItemService.GetLatestItemByItemNumber(e.Context.SelectedObject.Label).ToItemRevision()
                    Case "CUSTENT"
                        Return Me.Connection.CustomObjectManager.GetCustomObjectsByIds({e.Context.SelectedObject.Id}).First.Value
                    Case "CO"
                        Return Me.Connection.ChangeOrderManager.GetChangeOrdersByIds({e.Context.SelectedObject.Id}).First.Value
                End Select
            End If
            ' A class id not matched by any case above also returns Nothing.
            Return Nothing
        End Function

#End Region

#Region "#Function Methods for file"

        Public Function IsAssignedToItem(parentFile As IEntity) As Boolean
            Return Me.IsAssignedToItem(parentFile.ToSingleArray)
        End Function

        Public Function IsAssignedToItem(parentFiles As IEnumerable(Of IEntity)) As Boolean
            ' This reads the ItemLinked property for every given entity in a single
            ' GetPropertyValues call.
            Dim dicItemLinked = Me.GetPropertyValues(parentFiles, ToPropertyDefinition("ItemLinked").DispName.ToSingleArray)
            If (dicItemLinked IsNot Nothing) Then
                ' The result is True only when every entry has a value and each entry's first
                ' value is True. A single missing value, or a Nothing result from the lookup,
                ' gives False.
                If (Not dicItemLinked.Any(Function(x) x.Value Is Nothing) AndAlso dicItemLinked.All(Function(x) x.Value.First.Val = True)) Then
                    Return True
                End If
            End If

            Return False
        End Function

        Public Function SetFileLifeCycleDefinitionToNull(parentFileMasterIds As IEnumerable(Of Long)) As IEnumerable(Of File)
            ' This builds three parallel arrays of equal length, one entry per master id, with
            ' life cycle definition id 0 and state id -1 at each position. Callers should pass a
            ' collection that can be enumerated more than once, because the ids are enumerated
            ' three times.
            Return Me.Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleDefinitions(parentFileMasterIds.ToArray(), parentFileMasterIds.Select(Function(x) CLng(0)).ToArray(), parentFileMasterIds.Select(Function(x) CLng(-1)).ToArray(), "Set life cycle definition to null").ToArray()
        End Function

        Public Function SetFileRevisionDefinitionAndNumberToNull(fileIds As IEnumerable(Of Long)) As IEnumerable(Of File)
            ' Each file id is paired by position with revision definition id 0 and an empty
            ' revision number, all applied with a single comment.
            Return Me.Connection.WebServiceManager.DocumentServiceExtensions.UpdateRevisionDefinitionAndNumbers(fileIds.ToArray, fileIds.Select(Function(x) CLng(0)).ToArray, fileIds.Select(Function(x) CStr("")).ToArray, "Set revisionnumber and revisiondefinition to null").ToArray()
        End Function

#End Region

    End Class
End Namespace
