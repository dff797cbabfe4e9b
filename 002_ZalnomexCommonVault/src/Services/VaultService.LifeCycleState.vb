' Moves a set of Vault entities onto a named lifecycle definition and state, and returns the
' entities that came back from the server. The definition and state are looked up by display name
' in the class's shared LifeCycleDefinitions list. The method then branches on the first entity's
' class and splits the input into two groups: entities that need a new definition, and entities
' that only need a new state. Each group goes to the matching bulk web-service call, and the
' results are wrapped as entity objects. Entities of classes outside items, files, folders and
' custom objects are appended unchanged.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Utils

Namespace Services
Partial Public Class VaultService

    ''' <summary>
    ''' Expects a non-empty collection whose entities all share the first one's class. Entities
    ''' already on the target definition and state are left alone and are not included in the
    ''' result.
    ''' </summary>
    Public Function UpdateLifeCycleState(
            ents As IEnumerable(Of IEntity), lifeCycleDefinitionName As String, toStateName As String, Optional comment As String = Nothing) _
        As IEnumerable(Of IEntity)

        ' This default text is sent as the change comment on every update call below.
        If comment Is Nothing Then comment = "Update life cycle state/definition"

        ' Matching is exact on DispName, and the first match wins if names repeat. This throw and
        ' the one below sit outside the Try, so their messages reach the caller unwrapped.
        Dim lfcDef = LifeCycleDefinitions.FirstOrDefault(Function(c) c.DispName = lifeCycleDefinitionName)
        If lfcDef Is Nothing Then Throw New Exception($"Found no LifeCycle Definition: {lifeCycleDefinitionName}")

        ' The state is searched only within the chosen definition, so a state name taken from
        ' another definition is not found.
        Dim lfcState = lfcDef.StateArray.FirstOrDefault(Function(c) c.DispName = toStateName)
        If lfcState Is Nothing Then Throw New Exception($"Found no LifeCycleSate: {toStateName}")

        Dim updatedEnts = New List(Of IEntity)

        ' These iteration ids are used to fetch current server records for items, folders and
        ' custom objects. The file branch does not use them.
        Dim iids = ents.Select(Function(ent) ent.EntityIterationId).ToArray()

        Try
            ' The branch is chosen once, from the first entity. An empty collection makes First
            ' throw, and that error is caught and wrapped below.
            Select Case ents.First().EntityClass.ServerId
                Case "ITEM"
                    Dim items = Connection.WebServiceManager.ItemService.GetItemsByIds(iids).ToList()

                    ' Definition changes take priority, because that call also sets the state. For
                    ' example, take items A (other definition), B (target definition, other state)
                    ' and C (target definition and state). A goes to the definition update, B to
                    ' the state update, and C is skipped.
                    Dim itemsUpdateLfcDef = items.Where(Function(c) c.Lfcycmoddefid <> lfcDef.Id)
                    ' Items are fetched by iteration id, but the update calls below take master
                    ' ids.
                    Dim iidsUpdateLfcDef = itemsUpdateLfcDef.Select(Function(item) item.MasterId).ToArray()

                    Dim itemsUpdateLfcState = items.Where(Function(c) c.Lfcycmoddefid = lfcDef.Id AndAlso c.LfCycStateId <> lfcState.Id)
                    Dim iidsUpdateLfcState = itemsUpdateLfcState.Select(Function(item) item.MasterId).ToArray()

                    If iidsUpdateLfcDef.Any() Then
                        ' The three arrays are parallel. Entry i of the id, definition and state
                        ' arrays describes one item, so all three must have the same length.
                        Dim updatedItems = _
                            Connection.WebServiceManager.ItemService.UpdateItemLifeCycleDefinitions(iidsUpdateLfcDef, iidsUpdateLfcDef.Select(Function(c) lfcDef.Id).ToArray(), _
                                                                                                   iidsUpdateLfcDef.Select(Function(c) lfcState.Id).ToArray(), comment)
                        ' An empty result, or a first element with Id -1, counts as no update. In
                        ' that case nothing is added and no error is raised.
                        If updatedItems IsNot Nothing AndAlso updatedItems.Any() AndAlso updatedItems.First().Id <> -1 Then
                            updatedEnts.AddRange(updatedItems.Select(Function(e) New ItemRevision(Connection, e)).ToArray())
                        End If
                    End If

                    ' Exit Select leaves only this Case. Control continues at the pass-through
                    ' step after End Select.
                    If Not iidsUpdateLfcState.Any() Then Exit Select

                    Dim updatedItems2 = _
                        Connection.WebServiceManager.ItemService.UpdateItemLifeCycleStates(iidsUpdateLfcState, iidsUpdateLfcState.Select(Function(c) lfcState.Id).ToArray(), comment)

                    If updatedItems2 Is Nothing OrElse Not updatedItems2.Any() OrElse updatedItems2.First().Id = -1 Then Exit Select

                    updatedEnts.AddRange(updatedItems2.Select(Function(e) New ItemRevision(Connection, e)).ToArray())
                Case "FILE"
                    ' Files are not re-fetched. They are split using the lifecycle data already
                    ' held on each FileIteration, and the comparison is by display name rather
                    ' than by id.
                    Dim files = ents.Select(Function(file) DirectCast(file, FileIteration)).Where(Function(c) c.EntityLifeCycleDefinition.DisplayName <> lfcDef.DispName).Select(Function(c) c.EntityMasterId).ToArray()
                    Dim filesUpdateState = ents.Select(Function(file) DirectCast(file, FileIteration)).Where(Function(c) c.EntityLifeCycleDefinition.DisplayName = lfcDef.DispName AndAlso c.EntityLifeCycleState.DisplayName <> lfcState.DispName).Select(Function(c) c.EntityMasterId).ToArray()

                    If files.Any() Then
                        Dim updatedFiles = _
                            Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleDefinitions(files, files.Select(Function(c) lfcDef.Id).ToArray(), _
                                                                                                                 files.Select(Function(c) lfcState.Id).ToArray(), comment)

                        ' For files, a Nothing Name on the first returned file is the sign that no
                        ' update happened.
                        If updatedFiles IsNot Nothing AndAlso updatedFiles.Any() AndAlso updatedFiles.First().Name IsNot Nothing Then
                            updatedEnts.AddRange(updatedFiles.Select(Function(e) New FileIteration(Connection, e)).ToArray())
                        End If
                    End If

                    If Not filesUpdateState.Any() Then Exit Select

                    Dim updatedFiles2 = _
                        Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleStates(filesUpdateState, filesUpdateState.Select(Function(c) lfcState.Id).ToArray(), comment)

                    If updatedFiles2 Is Nothing OrElse Not updatedFiles2.Any() OrElse updatedFiles2.First().Name Is Nothing Then Exit Select

                    updatedEnts.AddRange(updatedFiles2.Select(Function(e) New FileIteration(Connection, e)).ToArray())
                Case "FLDR"
                    ' Folders are keyed by Id. The same ids feed both update groups.
                    Dim folders = Connection.WebServiceManager.DocumentService.GetFoldersByIds(iids)

                    ' A folder on another definition gets its definition and state set in one
                    ' call, and is kept out of the state-only group.
                    Dim foldersUpdateLfcDef = folders.Where(Function(c) c.FldLfCycId <> lfcDef.Id).Select(Function(c) c.Id).ToArray()
                    Dim foldersUpdateLfcState = folders.Where(Function(c) c.FldLfCycId = lfcDef.Id AndAlso c.LfCycStateId <> lfcState.Id).Select(Function(c) c.Id).ToArray()

                    If foldersUpdateLfcDef.Any() Then
                        Dim updatedFolders = _
                            Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderLifeCycleDefinitions(foldersUpdateLfcDef, foldersUpdateLfcDef.Select(Function(c) lfcDef.Id).ToArray(), _
                                                                                                                    foldersUpdateLfcDef.Select(Function(c) lfcState.Id).ToArray(), comment)

                        If updatedFolders IsNot Nothing AndAlso updatedFolders.Any() AndAlso updatedFolders.First().Id <> -1 Then
                            updatedEnts.AddRange(updatedFolders.Select(Function(e) New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, e)).ToArray())
                        End If
                    End If

                    If Not foldersUpdateLfcState.Any() Then Exit Select

                    Dim updatedFolders2 = _
                        Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderLifeCycleStates(foldersUpdateLfcState, foldersUpdateLfcState.Select(Function(c) lfcState.Id).ToArray(), comment)

                    If updatedFolders2 Is Nothing OrElse Not updatedFolders2.Any() OrElse updatedFolders2.First().Id = -1 Then Exit Select

                    updatedEnts.AddRange(updatedFolders2.Select(Function(e) New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, e)).ToArray())
                Case "CUSTENT"
                    ' Custom objects follow the same split as items, but are keyed by their own
                    ' Id.
                    Dim customObjects = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(iids)
                    Dim customObjectsUpdateLfcDef = customObjects.Where(Function(co) co.LfCycDefId <> lfcDef.Id).Select(Function(c) c.Id).ToArray()
                    Dim customObjectsUpdateLfcState = customObjects.Where(Function(co) co.LfCycDefId = lfcDef.Id AndAlso co.LfCycStateId <> lfcState.Id).Select(Function(c) c.Id).ToArray()

                    If customObjectsUpdateLfcDef.Any() Then
                        Dim updatedItems = _
                            Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityLifeCycleDefinitions(customObjectsUpdateLfcDef, _
                                                                                                                    customObjectsUpdateLfcDef.Select(Function(c) lfcDef.Id).ToArray(), _
                                                                                                                    customObjectsUpdateLfcDef.Select(Function(c) lfcState.Id).ToArray(), comment)
                        If updatedItems IsNot Nothing AndAlso updatedItems.Any() AndAlso updatedItems.First().Id <> -1 Then
                            updatedEnts.AddRange(updatedItems.Select(Function(e) New CustomObject(Connection, e)).ToArray())
                        End If
                    End If

                    If Not customObjectsUpdateLfcState.Any() Then Exit Select

                    Dim updatedItems2 = _
                        Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityLifeCycleStates(customObjectsUpdateLfcState, _
                                                                                                          customObjectsUpdateLfcState.Select(Function(c) lfcState.Id).ToArray(), comment)

                    If updatedItems2 Is Nothing OrElse Not updatedItems2.Any() OrElse updatedItems2.First().Id = -1 Then Exit Select

                    updatedEnts.AddRange(updatedItems2.Select(Function(e) New CustomObject(Connection, e)).ToArray())
            End Select

            ' Entities of any other class are returned as they were given. If the first entity is
            ' of such a class, no Case runs and only these pass-through entities come back.
            Dim rest = ents.Where(Function(i) i.EntityClass.Id <> "FLDR" AndAlso i.EntityClass.Id <> "ITEM" AndAlso i.EntityClass.Id <> "FILE" AndAlso i.EntityClass.Id <> "CUSTENT").ToList()
            If rest.Any() Then updatedEnts.AddRange(rest)

            Return updatedEnts.ToArray()
        Catch ex As Exception
            ' Every failure is rethrown as a plain Exception whose message is run through
            ' ToErrorDescription. This includes server errors, failed casts and an empty input.
            ' The original exception is not attached as the inner exception.
            Throw New Exception($"Failed update state and/or definiton: {ex.Message.ToErrorDescription()}")
        End Try

    End Function

End Class
End Namespace
