' Changes the revision scheme and revision value of Vault items and files through the web
' services, lists the lifecycle states reachable from an entity's current state, and checks
' entities against condition lists using server property values. The id-based UpdateRevision
' resolves the definition and hands off to the name-based overload, which splits the input by
' entity class, sends one batched service call per class and passes other entities through
' unchanged. The entity-based transition lookup reads the entity's "Lifecycle Definition" and
' "State" properties and delegates to the name-based overload. Single-entity validation wraps the
' entity and reads back the one entry of the batch result.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services

    Partial Public Class VaultService

        ''' <summary>
        ''' Updates the Revison to the Revison passed as a parameter
        ''' </summary>
        ''' <param name="ents">Entities to be updated</param>
        ''' <param name="toRevisionDefinitionId">Revision Definition ID which will be referenced using the Name afterwards</param>
        ''' <param name="toRevision">Revision which will be set</param>
        ''' <returns>Updated Files</returns>
        Public Function UpdateRevision(ByVal ents As IEnumerable(Of IEntity),
                                       ByVal toRevisionDefinitionId As Long,
                                       ByVal toRevision As String,
                                       Optional comment As String = Nothing) As IEnumerable(Of IEntity)

            ' The definition is found by Id, but only its display name is passed on, so the name
            ' overload resolves it again by DispName.
            Dim revdef = RevisionDefinitions.FirstOrDefault(Function(f) f.Id = toRevisionDefinitionId)

            ' Throwing here means no service call is made when the id is unknown.
            If revdef Is Nothing Then
                Throw New Exception($"Found no Revision Definition Id: {toRevisionDefinitionId}")
            End If

            Return UpdateRevision(ents, revdef.DispName, toRevision, comment)
        End Function

        ''' <summary>
        ''' Updates the Revison to the Revison passed as a parameter
        ''' </summary>
        ''' <param name="ents">Entities to be updated</param>
        ''' <param name="toRevisionDefinitionName">Revision Definition Name</param>
        ''' <param name="toRevision">Revision which will be set</param>
        ''' <returns>Updated Files</returns>
        ''' <remarks>File Name is updated as well. Update of Attachments are not supported.
        ''' Root file will be updated as well</remarks>
        Public Function UpdateRevision(ByVal ents As IEnumerable(Of IEntity),
                                       ByVal toRevisionDefinitionName As String,
                                       ByVal toRevision As String,
                                       Optional comment As String = Nothing) As IEnumerable(Of IEntity)

            ' Results are appended in a fixed order: updated items, then updated files, then the
            ' untouched entities of other classes.
            Dim updatedEnts As New List(Of IEntity)

            ' Only Nothing is replaced by the default text; an empty string is sent as given.
            If comment Is Nothing Then
                comment = "Update revision"
            End If

            Dim revdef = RevisionDefinitions.FirstOrDefault(Function(f) f.DispName = toRevisionDefinitionName)

            ' An unmatched name throws before the Try below, so this message is not rewrapped.
            If revdef Is Nothing Then
                Throw New Exception($"Found no Revision Definition: {toRevisionDefinitionName}")
            End If

            ' Everything inside, including the DirectCast conversions and the service calls, is
            ' rewrapped by the Catch below.
            Try

                ' Items and files are each taken from the input by their own class and updated
                ' separately.
                If ents.Any(Function(e) e.EntityClass.ServerId = "ITEM") Then
                        ' Only iterations whose LatestIteration is true are sent; the others are
                        ' not in the result.
                        Dim items = ents.
                            Where(Function(e) e.EntityClass.ServerId = "ITEM").
                            Select(Function(item) DirectCast(item, ItemRevision)).
                            Where(Function(f) f.LatestIteration).
                            Select(Function(item) item.EntityIterationId).ToArray

                        ' If every item in the input is a non-latest iteration, no item service
                        ' call is made.
                        If items.Any Then
                            ' The three arrays are parallel and of equal length: for 3 item
                            ' iteration ids, 3 copies of revdef.Id and 3 copies of toRevision are
                            ' sent, so every item gets the same definition and revision.
                            Dim updatedItems = Connection.WebServiceManager.ItemService.UpdateRevisionDefinitionAndNumbers(
                                    items, items.Select(Function(f) revdef.Id).ToArray,
                                    items.Select(Function(f) toRevision).ToArray, comment)

                            ' A result whose first element has Id -1 is discarded without an
                            ' error, so no item is added to the returned list in that case.
                            If updatedItems IsNot Nothing AndAlso updatedItems.Any AndAlso updatedItems.First.Id <> -1 Then
                                updatedEnts.AddRange(updatedItems.Select(Function(e) New ItemRevision(Connection, e)).ToArray)
                            End If
                        End If
                End If
                ' Files follow the same filter-and-batch path as items, through the document
                ' service extensions instead.
                If ents.Any(Function(e) e.EntityClass.ServerId = "FILE") Then
                        Dim files = ents.
                            Where(Function(e) e.EntityClass.ServerId = "FILE").
                            Select(Function(file) DirectCast(file, FileIteration)).
                            Where(Function(f) f.LatestIteration).
                            Select(Function(file) file.EntityIterationId).ToArray

                        If files.Any Then

                            Dim updatedFiles = Connection.WebServiceManager.DocumentServiceExtensions.UpdateRevisionDefinitionAndNumbers(
                                files, files.Select(Function(f) revdef.Id).ToArray,
                                files.Select(Function(f) toRevision).ToArray, comment)

                            ' Here the returned files are accepted only if the first one has a
                            ' Name; otherwise none of them is added.
                            If updatedFiles IsNot Nothing AndAlso updatedFiles.Any AndAlso updatedFiles.First.Name IsNot Nothing Then
                                updatedEnts.AddRange(updatedFiles.Select(Function(e) New FileIteration(Connection, e)).ToArray)
                            End If
                        End If
                End If

                ' Entities that are neither items nor files are returned as they were passed in,
                ' without any revision change.
                Dim otherEntsClass = ents.Where(Function(ec) ec.EntityClass.ServerId <> "ITEM" AndAlso ec.EntityClass.ServerId <> "FILE").ToList
                If otherEntsClass.Any Then
                    updatedEnts.AddRange(otherEntsClass)
                End If

                Return updatedEnts.ToArray

            Catch ex As Exception
                ' Any failure surfaces as a plain Exception carrying only the message.
                Throw New Exception($"Failed update Revison: {ex.Message.ToErrorDescription}")
            End Try

        End Function

        ''' <summary>
        ''' Gets allowed State Transistions for given Entities
        ''' </summary>
        ''' <param name="entity">Entity</param>
        Public Function GetAllowedStateTransistions(ByVal entity As IEntity) As IEnumerable(Of String)
            ' The lifecycle definition name comes from the entity's property value; a missing or
            ' blank value ends the lookup with an empty result.
            Dim LifecycleDefinition = GetPropertyValue(entity, "Lifecycle Definition").Val

            If LifecycleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(LifecycleDefinition.ToString) Then
                Dim State = GetPropertyValue(entity, "State").Val

                ' Both the lifecycle definition and the state must be non-blank before any server
                ' lookup happens.
                If State IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(State.ToString) Then
                    Return Me.GetAllowedStateTransistions(CStr(State), LifecycleDefinition.ToString)
                End If
            End If

            ' Returned when either property is Nothing or whitespace, so callers get an empty
            ' sequence rather than an exception in that case.
            Return Enumerable.Empty(Of String)()
        End Function

        ''' <summary>
        ''' Gets allowed State Transistions for given state
        ''' </summary>
        ''' <param name="currentEntityState">Current State</param>
        ''' <param name="lifeCycleDefinitionName">Lifecycle Definition Name of Entity</param>
        Public Function GetAllowedStateTransistions(ByVal currentEntityState As String, ByVal lifeCycleDefinitionName As String) As IEnumerable(Of String)
            Dim statesTransistions = Connection.WebServiceManager.LifeCycleService.GetAllowedLifeCycleStateTransitionIds.ToList

            ' First throws if no lifecycle definition has this display name, and the next line
            ' throws likewise if the state name is not in that definition.
            Dim currentLifeCycle = LifeCycleDefinitions.First(Function(f) f.DispName = lifeCycleDefinitionName)
            Dim currentLifeCycleStateId = currentLifeCycle.StateArray.First(Function(l) l.DispName = currentEntityState).Id
            ' Only transitions that start at the current state are kept; their ToId values name
            ' the reachable states.
            Dim possibleLifeCycleTransitions = currentLifeCycle.TransArray.Where(Function(f) f.FromId = currentLifeCycleStateId)

            ' Names come out in StateArray order, and a state reached by several transitions still
            ' appears once, because each state is tested a single time.
            Return (From s In currentLifeCycle.StateArray
                    Where possibleLifeCycleTransitions.Any(Function(x) x.ToId = s.Id)
                    Select s.DispName).ToArray
        End Function

        ''' <summary>
        ''' Validates given Entity by conditions
        ''' </summary>
        ''' <param name="ent">Entity</param>
        ''' <param name="conditionLists">Condition Lists</param>
        Public Function ValidateConditions(ent As IEntity, conditionLists As IEnumerable(Of ConditionList)) As Boolean
            ' With one entity in a non-empty input the dictionary holds exactly one entry, so
            ' First.Value is that entity's result.
            Return ValidateConditions(ent.ToSingleArray, conditionLists).First.Value
        End Function

        ''' <summary>
        ''' Validates given Entities by conditions
        ''' </summary>
        ''' <param name="ents">Entities</param>
        ''' <param name="conditionLists">Condition Lists</param>
        ''' <returns>Entity and Result</returns>
        Public Function ValidateConditions(ents As IEnumerable(Of IEntity), conditionLists As IEnumerable(Of ConditionList)) As Dictionary(Of IEntity, Boolean)
            Dim results As New Dictionary(Of IEntity, Boolean)

            ' An empty input gives an empty dictionary without any server call.
            If Not ents.Any Then
                Return results
            End If

            If Not conditionLists.Any Then
                ' With no condition lists there is nothing to fail, so every entity is reported as
                ' valid.
                Return ents.ToDictionary(Function(x) x, Function(y) True)
            End If

            ' The property definition ids of all conditions are merged and deduplicated, so each
            ' class query asks for every property any condition needs.
            Dim propertyIds = conditionLists.SelectMany(Function(x) x.Conditions.Select(Function(x2) x2.PropertyDefinition.Id).ToArray).Distinct.ToArray
            Dim groupedEnts = ents.Select(Function(ent) ent).GroupBy(Function(ent) ent.EntityClass.ServerId, Function(ServerId, y) New With {.ServerId = ServerId, .Entities = y})

            Dim propertyInsts As New List(Of PropInst)
            Dim propInsts() As PropInst
            For Each group In groupedEnts
                ' One property request is made per entity class, covering all entities of that
                ' class at once.
                propInsts = Connection.WebServiceManager.PropertyService.GetProperties(group.ServerId, group.Entities.ToIds, propertyIds)
                If propInsts IsNot Nothing AndAlso propInsts.Any Then
                    propertyInsts.AddRange(propInsts)
                End If
            Next

            For Each ent In ents
                ' This test is on the whole fetched list: if no properties came back for any
                ' entity, every entity is reported as invalid.
                If propertyInsts.Any Then
                    ' Properties are matched to the entity by EntityId alone; an entity with none
                    ' of its own gets an empty array handed to EntityMatches.
                    Dim entProps = propertyInsts.Where(Function(f) f.EntityId = ent.EntityId).ToArray
                    'all conditionLists needs to be valid
                    Dim result = conditionLists.All(Function(conditionList)
                                                        Return conditionList.EntityMatches(entProps)
                                                    End Function)
                    ' If the same entity appears more than once in the input, its first result is
                    ' kept and later ones are ignored.
                    If Not results.ContainsKey(ent) Then
                        results.Add(ent, result)
                    End If
                Else
                    If Not results.ContainsKey(ent) Then
                        results.Add(ent, False)
                    End If
                End If
            Next

            Return results
        End Function

    End Class

End Namespace
