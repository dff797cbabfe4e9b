' Reads and writes Vault property values for entities through the web service manager of the
' shared Connection. The read overloads for general entities fetch instances with
' GetPropertyInstances and regroup them per entity with GetGroupedByEnt, then return either a flat
' list or a per-entity dictionary. The link overloads query the property service directly under
' the "LINK" entity class. Writing file properties checks each file out if needed, updates it by
' master id and checks it back in, undoing its own checkout if a step fails. Updating property
' definitions first groups entities that need the same change, then hands each group to another
' overload in one call per group.
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports Autodesk.Connectivity.WebServices
Imports System.Web.Services
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Vault.Models


Namespace Services
   Partial Public Class VaultService

#Region "Properties"

#Region "GetProperties"

      ''' <summary>
      ''' Flattens the per-entity groups into one list, so the result keeps whatever order
      ''' GetGroupedByEnt yields.
      ''' </summary>
      Public Function GetPropertyValues(ent As IEntity, props As IEnumerable(Of String)) As List(Of PropInst)
         Dim result As New List(Of PropInst)
         Dim allProperties = GetPropertyInstances({ent}, props)
         Dim groupedProperties = GetGroupedByEnt(allProperties, {ent})
         groupedProperties.ToList.ForEach(Sub(x) result.AddRange(x.Value))
         Return result
      End Function

      ''' <summary>
      ''' Same as the string overload, but the definitions are reduced to their display names first,
      ''' so two definitions sharing a display name ask for the same property.
      ''' </summary>
      Public Function GetPropertyValues(ent As IEntity, props As IEnumerable(Of PropDef)) As List(Of PropInst)
         Dim result As New List(Of PropInst)
         Dim allProperties = GetPropertyInstances({ent}, props.Select(Function(x) x.DispName).ToArray)
         Dim groupedProperties = GetGroupedByEnt(allProperties, {ent})
         groupedProperties.ToList.ForEach(Sub(x) result.AddRange(x.Value))
         Return result
      End Function

      ''' <summary>
      ''' Queries all entities in one pass and concatenates each entity's instances into one list,
      ''' which loses which entity each instance came from; the dictionary overload keeps that.
      ''' </summary>
      Public Function GetPropertyValues(ents As IEnumerable(Of IEntity), props As IEnumerable(Of PropDef)) As List(Of PropInst)
         Dim result As New List(Of PropInst)
         Dim allProperties = GetPropertyInstances(ents, props.Select(Function(x) x.DispName).ToArray)
         Dim groupedProperties = GetGroupedByEnt(allProperties, ents)
         groupedProperties.ToList.ForEach(Sub(x) result.AddRange(x.Value))
         Return result
      End Function

      ''' <summary>
      ''' Keeps the grouping as a dictionary keyed by entity; Dictionary.Add throws if the grouping
      ''' yields the same key twice.
      ''' </summary>
      Public Function GetPropertyValues(ents As IEnumerable(Of IEntity), props As IEnumerable(Of String)) As Dictionary(Of IEntity, List(Of PropInst))
         Dim result As New Dictionary(Of IEntity, List(Of PropInst))
         Dim allProperties = GetPropertyInstances(ents, props)
         Dim groupedProperties = GetGroupedByEnt(allProperties, ents)
         groupedProperties.ToList.ForEach(Sub(x) result.Add(x.Key, x.Value))
         Return result
      End Function

      ''' <summary>
      ''' Resolves the name to a LINK definition and reads it for one link. First throws when no
      ''' definition matches the name, and FirstOrDefault gives Nothing when the service returns no
      ''' instance.
      ''' </summary>
      Public Function GetPropertyValue(ent As Lnk, prop As String) As PropInst
         Dim propDef = GetPropertyDefinitions("LINK", prop.ToSingleArray)
         Dim sLinkProperties As PropInst = Connection.WebServiceManager.PropertyService.GetProperties("LINK", ent.Id.ToSingleArray, propDef.First.Id.ToSingleArray).FirstOrDefault
         Return sLinkProperties
      End Function

      ''' <summary>
      ''' Passes the link ids and definition ids straight to the property service without resolving
      ''' any names.
      ''' </summary>
      Public Function GetPropertyValues(ents As IEnumerable(Of Lnk), props As IEnumerable(Of PropDef)) As IEnumerable(Of PropInst)
         Dim sLinkProperties As IEnumerable(Of PropInst) = Connection.WebServiceManager.PropertyService.GetProperties("LINK", ents.ToIds, props.ToIds)
         Return sLinkProperties
      End Function

      ''' <summary>
      ''' Resolves the names to LINK definitions first, then reads all requested values for all
      ''' links in a single service call.
      ''' </summary>
      Public Function GetPropertyValues(ents As IEnumerable(Of Lnk), props As IEnumerable(Of String)) As IEnumerable(Of PropInst)
         Dim propDef = GetPropertyDefinitions("LINK", props)
         Dim sLinkProperties As IEnumerable(Of PropInst) = Connection.WebServiceManager.PropertyService.GetProperties("LINK", ents.ToIds, propDef.ToIds)
         Return sLinkProperties
      End Function

#End Region

#Region "SetProperties"

      ''' <summary>
      ''' Wraps the single entity so the batch overload does the work.
      ''' </summary>
      Public Function SetFilePropertyValuesUnMapped(entity As IEntity, propertyValues As Dictionary(Of PropDef, Object), Optional keepCheckedOut As Boolean = False) As IEnumerable(Of FileIteration)
         Return SetFilePropertyValuesUnMapped(entity.ToSingleArray, propertyValues, keepCheckedOut)
      End Function

      Public Function SetFilePropertyValuesUnMapped(entities As IEnumerable(Of IEntity), propertyValues As Dictionary(Of PropDef, Object), Optional keepCheckedOut As Boolean = False) As IEnumerable(Of FileIteration)
         ' Empty input skips the whole Try block and falls through to the empty result at the end.
         If entities.Any Then
            ' Holds the master id of a file this call checked out and has not finished yet; -1
            ' means there is nothing to undo.
            Dim undoMasterId As Long = -1
            Try
               ' This exception is thrown inside the Try, so the caller sees it wrapped in the
               ' "Failed update properties" message.
               If Not entities.All(Function(x) TypeOf x Is FileIteration) Then
                  Throw New Exception($"Function only for files {NameOf(SetFilePropertyValuesUnMapped)}")
               End If

               Dim files As New List(Of FileIteration)
               For Each entity As IEntity In entities

                  Dim propertyInstPost As New List(Of PropInstParam)
                  ' The same dictionary is turned into parameters for every file, so each file
                  ' receives identical values.
                  propertyValues.ToList.ForEach(Sub(x) propertyInstPost.Add(New PropInstParam With {.PropDefId = x.Key.Id, .Val = x.Value}))

                  Dim aPropParamArray() As PropInstParamArray = {
                     New PropInstParamArray With {.Items = propertyInstPost.ToArray}
                 }

                  ' Files that were already checked out are updated in place and never recorded
                  ' for undo, so a failure leaves their checkout as it was.
                  If Not entity.ToFileIteration.IsCheckedOut Then
                     entity = entity.ToFileIteration.CheckOut
                     undoMasterId = entity.EntityMasterId
                  End If

                  ' Uses the master id of the current entity, which after CheckOut is the
                  ' checked-out iteration.
                  Connection.WebServiceManager.DocumentService.UpdateFileProperties({entity.EntityMasterId}, aPropParamArray)

                  ' With keepCheckedOut the file stays checked out, and the checked-out iteration
                  ' is what gets returned.
                  If Not keepCheckedOut Then entity = entity.ToFileIteration.CheckIn("Update properties", True)

                  ' Clearing the marker once a file is done means a later failure only undoes the
                  ' checkout of the file in progress.
                  undoMasterId = -1
                  files.Add(entity)
               Next

               ' The array holds the iterations after checkout or check-in, not the entities that
               ' were passed in.
               Return files.ToArray

            Catch ex As Exception
               ' Files handled before a failure stay updated and checked in, because nothing is
               ' rolled back. Only the message is kept, so the original exception type and stack
               ' are lost. A file checked out by this call and not yet checked in is released.
               If undoMasterId <> -1 Then
                  ' Errors from the undo are swallowed, so the wrapped original message is the one
                  ' thrown.
                  Try
                     Dim downloadTicket As ByteArray = Nothing
                     Connection.WebServiceManager.DocumentService.UndoCheckoutFile(undoMasterId, downloadTicket)
                  Catch
                  End Try
               End If
               Throw New Exception($"Failed update properties: {ex.Message.ToErrorDescription}")
            End Try
         End If

         ' Reached only when no entities were given.
         Return Enumerable.Empty(Of FileIteration)
      End Function

      ''' <summary>
      ''' Adds or removes the given definitions in batches of entities that need the same change.
      ''' Returns empty if IsLocked reports a lock; otherwise every input entity appears in the
      ''' result.
      ''' </summary>
      Public Function UpdatePropertyDefinitions(ents As IEnumerable(Of IEntity), definitions As IEnumerable(Of PropDef), addOrRemove As AddOrRemove) As IEnumerable(Of IEntity)
         If IsLocked(ents, True) Then Return Enumerable.Empty(Of IEntity)
         ' Reads the current properties of all entities in one call, using the entity class of the
         ' first entity for the whole set.
         Dim allProperties As IEnumerable(Of PropInst) = Connection.WebServiceManager.PropertyService.GetPropertiesByEntityIds(ents.First.EntityClass.ServerId, ents.ToIds)
         Dim returnFiles As New List(Of IEntity)

         ' The same definitions are given for both the add and the remove argument of each
         ' EntityPropertyInformation.
         Dim groupByIdeal = (From e In ents Select New EntityPropertyInformation(e, allProperties, definitions, definitions)).ToList

         Dim groupsForLater As New List(Of (IEnumerable(Of IEntity), IEnumerable(Of PropDef), IEnumerable(Of PropDef)))

         For Each entityInformation In groupByIdeal
            ' Skips entities that already joined a group, checking by reference identity.
            If Not groupsForLater.Any(Function(x) x.Item1.Any(Function(y) y Is entityInformation.Entity)) Then
               Dim sameFiles As New List(Of EntityPropertyInformation)
               ' Two entities match when they carry the same definition ids and need the same
               ' removal (or addition) ids, both compared as sorted id lists. For example, if A
               ' and B each carry ids {3, 7} and need {9} added while C carries only {3}, then A
               ' and B form one group and C another.
               If addOrRemove = Enums.AddOrRemove.Remove Then
                  sameFiles = groupByIdeal.Where(Function(x) _
                                                        (From t In entityInformation.PropertyInstances Order By t.PropDefId Select t.PropDefId).SequenceEqual(From q In x.PropertyInstances Order By q.PropDefId Select q.PropDefId) _
                                                        AndAlso (From t In entityInformation.PropertyDefintionsToRemove Order By t.Id Select t.Id).SequenceEqual(From q In x.PropertyDefintionsToRemove Order By q.Id Select q.Id)
                                                        ).ToList
               Else
                  sameFiles = groupByIdeal.Where(Function(x) _
                                                         (From t In entityInformation.PropertyInstances Order By t.PropDefId Select t.PropDefId).SequenceEqual(From q In x.PropertyInstances Order By q.PropDefId Select q.PropDefId) _
                                                         AndAlso (From t In entityInformation.PropertyDefintionsToAdd Order By t.Id Select t.Id).SequenceEqual(From q In x.PropertyDefintionsToAdd Order By q.Id Select q.Id)
                                                         ).ToList
               End If

               ' The current entity always matches itself, so each ungrouped entity starts a
               ' group; the first member's add and remove sets stand for the whole group.
               If sameFiles.Any Then
                  groupsForLater.Add((sameFiles.Select(Function(x) x.Entity).ToArray, sameFiles.First.PropertyDefintionsToAdd, sameFiles.First.PropertyDefintionsToRemove))
               End If
            End If
         Next


         For Each entityGroup In groupsForLater
            Dim updatedFiles As IEnumerable(Of IEntity)
            If addOrRemove = Enums.AddOrRemove.Remove Then
               ' Each group goes to the overload with separate add and remove lists, with the
               ' unused direction left empty.
               updatedFiles = UpdatePropertyDefinitions(entityGroup.Item1, New PropDef() {}, entityGroup.Item3)
            Else
               updatedFiles = UpdatePropertyDefinitions(entityGroup.Item1, entityGroup.Item2, New PropDef() {})
            End If
            returnFiles.AddRange(updatedFiles)
         Next

         ' Entities not returned by reference from any group update are appended as they are, so
         ' the result also covers entities that were not updated.
         Dim leftFiles = ents.Where(Function(x) Not returnFiles.Any(Function(y) y Is x)).ToList
         If leftFiles.Any Then returnFiles.AddRange(leftFiles)

         Return returnFiles

      End Function

#End Region

#End Region

   End Class
End Namespace
