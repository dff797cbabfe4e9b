' Changes the category of Vault entities and moves entities to a lifecycle state. UpdateCategory
' splits the entity-to-category dictionary by entity class id (FILE, FLDR, ITEM, CUSTENT). For
' each group it checks the entities, sends one bulk update to the matching web service, and wraps
' the returned objects as new entity instances. Entities of any other class are returned
' unchanged. The two id lists are shared by every group, so each step must refill them through
' getSpecificEntities before it reads them.
Imports System.ComponentModel

Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Imports Zalnomex.Common.Vault.Utils

Namespace Services
    Partial Public Class VaultService

        ''' <summary>
        ''' Each key is paired with the category it should receive. The result holds the refreshed
        ''' entities from each group plus the untouched entities of other classes. Groups are
        ''' committed one after another, so a failure in a later group leaves the earlier groups'
        ''' changes in place.
        ''' </summary>
        Public Function UpdateCategory(ByRef ents As Dictionary(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, Autodesk.Connectivity.WebServices.Cat)) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            Dim result As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            Try

                Dim ret As New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
                Dim fileMasterIds As New List(Of Long)
                Dim categoryIds As New List(Of Long)

                'Collect the master ids and target category ids of one entity class
                Dim getSpecificEntities = Sub(entities As Dictionary(Of IEntity, Cat), entityClassId As String)
                                              ' Both lists are shared across the four steps, so
                                              ' they must be cleared here; otherwise folder ids
                                              ' would be sent together with the file ids left over
                                              ' from step 1.
                                              fileMasterIds.Clear()
                                              categoryIds.Clear()
                                              ' Both lists are filled in the same pass, so index i
                                              ' in each list belongs to the same entity. For
                                              ' example, files with master ids 10 and 11 and
                                              ' categories 3 and 5 give {10,11} and {3,5}, and the
                                              ' service pairs them by position.
                                              For Each kvp As KeyValuePair(Of IEntity, Cat) In entities.Where(Function(x) x.Key.EntityClass.Id = entityClassId)
                                                  fileMasterIds.Add(kvp.Key.EntityMasterId)
                                                  categoryIds.Add(kvp.Value.Id)
                                              Next
                                          End Sub

                'Category supports the entity class
                Dim isCategorySupported = Function(kvp As KeyValuePair(Of IEntity, Cat)) kvp.Value.EntClassIdArray.Any(Function(id) id = kvp.Key.EntityClass.Id)

                '1. Update file(s)
                getSpecificEntities(ents, "FILE")
                ' An empty group makes no service call.
                If (fileMasterIds.Count > 0) Then
                    'Test Files CheckOut & locked
                    If ents.ToList().Any(Function(kvp) kvp.Key.EntityClass.Id = "FILE" AndAlso (Not isCategorySupported(kvp) OrElse DirectCast(kvp.Key, FileIteration).IsCheckedOut)) Then
                        ' Nothing has been changed yet when this aborts. The check in the
                        ' condition above uses DirectCast, so any FILE entity that is not a
                        ' FileIteration raises a cast error, which reaches the outer handler.
                        Throw New Exception("File(s) locked, checked out or not supporting category, update category(s) aborted")
                    End If
                    Try
                        'Update file categories
                        Dim files As File() = Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories(fileMasterIds.ToArray(), categoryIds.ToArray(), "Category updated")
                        ' Only the first returned file is examined; a null Name there means no
                        ' entities are added for this step.
                        If (files IsNot Nothing AndAlso files.Any AndAlso files.First().Name IsNot Nothing) Then
                            'Refresh changed files
                            ret.AddRange((From e In files Select New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(Connection, e)).ToArray())
                        End If
                    Catch ex As Exception
                        ' Only the message is kept, not the original exception, so its stack trace
                        ' is lost.
                        Throw New Exception("File Category(s) update error: " & ex.Message.ToErrorDescription)
                    End Try
                End If

                '2. Update Folder(s)
                getSpecificEntities(ents, "FLDR")
                ' The shared lists now hold folder master ids and their categories.
                If (fileMasterIds.Count > 0) Then
                    'Test Folders locked
                    If ents.ToList.Any(Function(kvp) kvp.Key.EntityClass.Id = "FLDR" AndAlso Not isCategorySupported(kvp)) Then
                        ' File categories already changed in step 1 stay changed when this throws.
                        Throw New Exception("Folder(s) locked, or not supporting category, update category(s) aborted")
                    End If
                    Try
                        'Update folder categories
                        Dim folders As Autodesk.Connectivity.WebServices.Folder() = Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderCategories(fileMasterIds.ToArray(), categoryIds.ToArray())
                        ' An Id of -1 on the first returned folder is treated as an empty result.
                        If (folders IsNot Nothing AndAlso folders.Any AndAlso folders.First.Id <> -1) Then
                            'Refresh changed folders
                            ret.AddRange((From e In folders Select New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, e)).ToArray())
                        End If
                    Catch ex As Exception
                        Throw New Exception("Folder Category(s) update error: " & ex.Message.ToErrorDescription)
                    End Try
                End If

                '3. Update Item(s)
                getSpecificEntities(ents, "ITEM")
                If (fileMasterIds.Count > 0) Then
                    'Test Items CheckOut & locked
                    If ents.ToList().Any(Function(kvp) kvp.Key.EntityClass.Id = "ITEM" AndAlso Not isCategorySupported(kvp)) Then
                        ' The condition above only tests whether the category supports the ITEM
                        ' class; checkout state is not examined for items.
                        Throw New Exception("Item(s) locked, checked out or not supporting category, update category(s) aborted")
                    End If
                    Try
                        'Update item categories
                        Dim items As Item() = Connection.WebServiceManager.ItemService.UpdateItemCategories(fileMasterIds.ToArray(), categoryIds.ToArray(), "Category updated")
                        ' New ItemRevision objects are built only when the first returned item has
                        ' a real Id.
                        If (items IsNot Nothing AndAlso items.Any AndAlso items.First.Id <> -1) Then
                            'Refresh changed items
                            ret.AddRange((From e In items Select New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision(Connection, e)).ToArray())
                        End If
                    Catch ex As Exception
                        Throw New Exception("Item Category(s) update error: " & ex.Message.ToErrorDescription)
                    End Try
                End If

                '4. Update Cust.Object(s)
                getSpecificEntities(ents, "CUSTENT")
                If (fileMasterIds.Count > 0) Then
                    ' The master ids are looked up as custom entity ids, and the entities found
                    ' here are only used for the check below.
                    Dim custEnts As CustEnt() = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(fileMasterIds.ToArray())

                    'Test Custom Objects locked
                    If ents.ToList().Any(Function(kvp) kvp.Key.EntityClass.Id = "CUSTENT" AndAlso (Not isCategorySupported(kvp) OrElse custEnts Is Nothing OrElse Not custEnts.Any(Function(ce) ce.Id = kvp.Key.EntityIterationId))) Then
                        ' An object is rejected when its category does not support CUSTENT, when
                        ' the lookup returned nothing, or when its EntityIterationId is not among
                        ' the returned ids.
                        Throw New Exception("Custom Object(s) locked, checked out or not supporting category, update category(s) aborted")
                    End If
                    Try
                        'Update custom object categories
                        Dim custObjs As CustEnt() = Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityCategories(fileMasterIds.ToArray(), categoryIds.ToArray())
                        ' The same -1 sentinel check as the folder and item steps.
                        If (custObjs IsNot Nothing AndAlso custObjs.Any AndAlso custObjs.First.Id <> -1) Then
                            'Refresh changed custom objects
                            ret.AddRange((From e In custObjs Select New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.CustomObject(Connection, e)).ToArray())
                        End If
                    Catch ex As Exception
                        Throw New Exception("Custom Object Category(s) update error: " & ex.Message.ToErrorDescription)
                    End Try
                End If

                'Treat other entities
                Dim others = ents.Keys.Where(Function(e) Not {"FILE", "FLDR", "ITEM", "CUSTENT"}.Contains(e.EntityClass.Id)).ToList()
                ' Entities of other classes pass through without any service call, so their
                ' category stays as it was.
                If others.Any Then
                    ret.AddRange(others)
                End If

                ' The list is copied to an array, so callers receive a fixed snapshot.
                result = ret.ToArray()

            Catch ex As Exception
                ' Messages that were already prefixed by the steps above get wrapped again, for
                ' example "General Category update error: File Category(s) update error: …".
                Throw New Exception("General Category update error: " & ex.Message.ToErrorDescription)
            End Try

            Return result
        End Function


        ''' <summary>
        ''' First throws when no loaded definition has this id. The definition's display name is
        ''' then passed to the name-based overload, which performs the state change.
        ''' </summary>
        Public Function UpdateLifeCycleState(ents As IEnumerable(Of IEntity), lifeCycleDefinitionId As Long, toStateName As String, Optional comment As String = Nothing) As IEnumerable(Of IEntity)
            Dim lifeCycleDefinition As Autodesk.Connectivity.WebServices.LfCycDef = LifeCycleDefinitions.First(Function(lifeCycleDef) lifeCycleDef.Id = lifeCycleDefinitionId)
            Return UpdateLifeCycleState(ents, lifeCycleDefinition.DispName, toStateName, comment)
        End Function


    End Class
End Namespace
