' Writes property values for items, change orders, folders and custom entities on the Vault
' server, and rejects file entities. Incoming values are first resolved and pruned of unchanged
' entries, then split into groups by entity class server id. Each group is checked for locks and
' supported properties before its first write. Title, description, units and the change order
' deadline are written as fields of the edited item or change order. Every other property goes
' through property instance parameters, built from shared id and value lists that loadPropVals
' refills for each group. Groups run in the order items, change orders, folders, custom entities.
Imports System.Windows
Imports Autodesk
Imports Autodesk.Connectivity
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Utils
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Extensions


Namespace Services
Partial Public Class VaultService

#Region "Properties"
    ''' <summary>Set property values for Items, Change Orders, Property Folders and Custom Entities</summary>
    ''' <remarks>Not supporting Files (use 'VaultExplorer.VaultService')</remarks>
    Friend Function SetPropertyValues(ByRef ents As Dictionary(Of IEntity, Dictionary(Of PropDef, Object))) As IEnumerable(Of IEntity)

        ' Resolution and pruning run before grouping, so an entity left with no values drops out
        ' of every group below through the Value.Any filter and is neither checked nor edited.
        LoadPropertyValuesByPropertyValueKeys(ents)
        RemoveNoNeedOfUpdateProperties(ents) 'Do not update property if value not changed

        ' Filled only by the item block, the change order loop and the pass-through of other
        ' classes; folders and custom entities are updated but not added.
        Dim res As New List(Of IEntity)

        'Files
        Dim flatFiles = (From kvp In ents.ToList Where kvp.Key.EntityClass.ServerId = "FILE" Where kvp.Value.Any Select kvp.Key, kvp.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
        'Folders
        Dim flds = (From kvp In ents.ToList Where kvp.Key.EntityClass.ServerId = "FLDR" Where kvp.Value.Any Select kvp.Key, kvp.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
        'Items
        Dim itms = (From kvp In ents.ToList Where kvp.Key.EntityClass.ServerId = "ITEM" Where kvp.Value.Any Select kvp.Key, kvp.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
        'Custom Entities
        Dim ces = (From kvp In ents.ToList Where kvp.Key.EntityClass.ServerId = "CUSTENT" Where kvp.Value.Any Select kvp.Key, kvp.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
        'Change Orders
        Dim cos = (From kvp In ents.ToList Where kvp.Key.EntityClass.ServerId = "CO" Where kvp.Value.Any Select kvp.Key, kvp.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)

        ' Checked before any other group is touched, so a request that contains a file writes
        ' nothing at all.
        If flatFiles.Count > 0 Then
            Throw New Exception("Set file properties for files not supported in VaultService base class, use 'VaultExplorer.VaultService'")
        End If

        'get propInstanceParameters
        Dim entIds As New List(Of Long)
        ' These lists are shared with loadPropVals and buildPIPAs and are overwritten by each
        ' group in turn, so each group must call loadPropVals before buildPIPAs.
        Dim propDefIds As New List(Of Long)
        Dim values As New List(Of Object)
        Dim loadPropVals = Sub(entVals As Dictionary(Of IEntity, Dictionary(Of PropDef, Object)))
                               entIds.Clear()
                               propDefIds.Clear()
                               values.Clear()
                               entIds.AddRange(entVals.Keys.Select(Function(en) en.EntityIterationId))
                               ' Property ids and values are read from the first entity's
                               ' dictionary only, so every entity in the group receives that one
                               ' set; entIds alone gets one entry per entity.
                               For Each pv As KeyValuePair(Of PropDef, Object) In entVals.Values.First
                                   propDefIds.Add(pv.Key.Id)
                                   values.Add(pv.Value)
                               Next
                           End Sub

        'predefine propDef list (properties not updated by property instance parameters)
        Dim appDeadlinePropDef = Me("CO").FirstOrDefault(Function(pd) pd.SysName = "ApproveDeadline")
        ' These definitions are left out of the parameter arrays and written as entity fields
        ' instead; the deadline is added only when the CO definitions contain ApproveDeadline.
        Dim specialPds = (From pd In Me("ITEM") Where pd.SysName = "Units" OrElse pd.SysName = "Title(Item,CO)" OrElse pd.SysName = "Description(Item,CO)" Select pd).ToList
        If appDeadlinePropDef IsNot Nothing Then specialPds.Add(appDeadlinePropDef)

        ' pdIds and vals must line up by index. The result has one array per id in entIds, each
        ' with the same non-special pairs, matching the parallel id and array arguments of the
        ' update services. Example: ids [10 Title, 20, 30], values [a, b, c] and two entities give
        ' two arrays, each holding 20=b and 30=c.
        Dim buildPIPAs = Function(pdIds As IEnumerable(Of Long), vals As IEnumerable(Of Object)) As PropInstParamArray()
                             Dim pips As New List(Of PropInstParam)
                             For i = 0 To pdIds.Count - 1
                                 Dim pdId = pdIds.ElementAt(i)
                                 If Not specialPds.Any(Function(pd) pd.Id = pdId) Then
                                     pips.Add(New PropInstParam With {.PropDefId = pdId, .Val = vals.ElementAt(i)})
                                 End If
                             Next
                             Return entIds.Select(Function(id) New PropInstParamArray With {.Items = pips.ToArray}).ToArray
                         End Function

        '####### ITEMS
        If itms.Any Then
            ' Every item is tested before EditItems, so one locked revision or unsupported
            ' definition stops the whole item group before anything is checked out.
            If itms.Any(Function(ent) DirectCast(ent.Key, ItemRevision).Locked OrElse Not PdefsSupported(ent)) Then
                Throw New Exception("Item(s) locked or not supporting property, failed update property(s)")
            End If
            loadPropVals(itms)
            Try
                ' Only decides whether the field pass below is needed; its entries are a subset of
                ' itms, because those already require at least one value.
                Dim itemRevs = (From kvp In ents Where kvp.Key.EntityClass.ServerId = "ITEM" Where kvp.Value.Any(Function(pv) specialPds.Contains(pv.Key)) Select kvp).ToDictionary(Function(x) DirectCast(x.Key, ItemRevision), Function(y) y.Value)
                ' From here on a failure reaches the Catch, which undoes the edit.
                Dim editedItems = Connection.WebServiceManager.ItemService.EditItems(itms.Keys.Select(Function(k) DirectCast(k, ItemRevision).RevisionId).ToArray)
                If itemRevs.Any Then
                    Dim updItems As New List(Of Item)
                    For Each itm In editedItems
                        ' Every edited item is looked up; one without such changes is committed as it is.
                        Dim itemRev = itms.First(Function(x) x.Key.EntityMasterId = itm.MasterId)
                        Dim titlePv = itemRev.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "Title(Item,CO)")
                        Dim descrPv = itemRev.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "Description(Item,CO)")
                        Dim unitsPv = itemRev.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "Units")
                        If titlePv.Key IsNot Nothing Then
                            itm.Title = CStr(titlePv.Value)
                        End If
                        If descrPv.Key IsNot Nothing Then
                            itm.Detail = CStr(descrPv.Value)
                        End If
                        If unitsPv.Key IsNot Nothing Then
                            ' First throws when no unit has that name, which ends in the Catch and
                            ' its undo.
                            Dim uom = Units.First(Function(u) u.UnitName = CStr(unitsPv.Value))
                            itm.Units = uom.UnitName
                            itm.UnitId = uom.Id
                        End If
                        updItems.Add(itm)
                    Next
                    ' Field changes are committed first. The latest revisions are then fetched by
                    ' master id and checked out again, so the parameter update works on the new
                    ' revisions.
                    Connection.WebServiceManager.ItemService.UpdateAndCommitItems(updItems.ToArray)
                    Dim latestItems = Connection.WebServiceManager.ItemService.GetLatestItemsByItemMasterIds(itms.Keys.Select(Function(k) DirectCast(k, ItemRevision).EntityMasterId).ToArray)
                    editedItems = Connection.WebServiceManager.ItemService.EditItems(latestItems.Select(Function(x) x.RevId).ToArray)
                End If
                Dim itemPipas = buildPIPAs(propDefIds.ToArray, values.ToArray)
                ' Skips the property call when every requested property was a special one; all
                ' arrays hold the same items, so the first stands for all.
                If itemPipas.First.Items.Any Then
                    editedItems = Connection.WebServiceManager.ItemService.UpdateItemProperties(editedItems.Select(Function(i) i.RevId).ToArray, itemPipas)
                End If
                ' Commits either the freshly edited items or those returned by
                ' UpdateItemProperties, and the result wraps that same set.
                Connection.WebServiceManager.ItemService.UpdateAndCommitItems(editedItems)
                res.AddRange(editedItems.Select(Function(e) New ItemRevision(Connection, e)).ToArray)
            Catch ex As Exception
                Try
                    ' Undo failures are swallowed so that the original error is the one reported.
                    Connection.WebServiceManager.ItemService.UndoEditItems(entIds.ToArray)
                Catch
                End Try
                Throw New Exception("Error update item property(s): " & ex.Message.ToErrorDescription)
            End Try
        End If

        '####### CHANGE ORDERS
        If cos.Any Then
            ' As with items, locks and support are tested for every change order before the first
            ' write.
            If cos.Any(Function(ent) DirectCast(ent.Key, Currency.Entities.ChangeOrder).IsLocked OrElse Not PdefsSupported(ent)) Then
                Throw New Exception("ChangeOrder(s) locked or not supporting property, failed update property(s)")
            End If
            loadPropVals(cos)
            Try
                Dim coPipas = buildPIPAs(propDefIds.ToArray, values.ToArray)
                If coPipas.First.Items.Any Then
                    ' Runs before the field pass, so non-special properties are already written if
                    ' the field pass then fails.
                    Connection.WebServiceManager.ChangeOrderService.UpdateChangeOrderProperties(entIds.ToArray, coPipas)
                End If
                Dim coVals = (From kvp In ents Where kvp.Key.EntityClass.ServerId = "CO" Where kvp.Value.Any(Function(pv) specialPds.Contains(pv.Key)) Select kvp).ToDictionary(Function(x) DirectCast(x.Key, Currency.Entities.ChangeOrder), Function(y) y.Value)
                If coVals.Any Then
                    For Each coEnt In cos
                        ' Each change order uses its own values; one without such changes is
                        ' skipped below.
                        Dim coVal = coEnt
                        Dim titlePv = coVal.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "Title(Item,CO)")
                        Dim descrPv = coVal.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "Description(Item,CO)")
                        Dim deadlinePv = coVal.Value.FirstOrDefault(Function(pi) pi.Key.SysName = "ApproveDeadline")
                        ' A change order is checked out only when it has at least one of title,
                        ' description or deadline.
                        If deadlinePv.Key IsNot Nothing OrElse titlePv.Key IsNot Nothing OrElse descrPv.Key IsNot Nothing Then
                            Dim editCo = Connection.WebServiceManager.ChangeOrderService.EditChangeOrder(coEnt.Key.EntityIterationId)
                            If titlePv.Key IsNot Nothing Then
                                editCo.Title = CStr(titlePv.Value)
                            End If
                            If descrPv.Key IsNot Nothing Then
                                editCo.Descr = CStr(descrPv.Value)
                            End If
                            If deadlinePv.Key IsNot Nothing Then
                                ' CDate converts the stored object, so a value that cannot be read
                                ' as a date throws into the Catch.
                                editCo.Deadline = CDate(deadlinePv.Value)
                            End If
                            ' Only id, number, title, description and deadline come from the
                            ' edited change order; the other arguments are passed as Nothing or 0.
                            Dim updCo = Connection.WebServiceManager.ChangeOrderService.UpdateChangeOrder(editCo.Id, editCo.Num, editCo.Title, editCo.Descr, editCo.Deadline,
                                                                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                                                         0, Nothing, Nothing)
                            ' Only change orders returned by this call enter the result, so one
                            ' changed solely through parameters is not returned.
                            If updCo IsNot Nothing Then
                                res.Add(New Currency.Entities.ChangeOrder(Connection, updCo))
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw New Exception("Error ChangeOrder property(s): " & ex.Message.ToErrorDescription)
            End Try
        End If

        '####### FOLDERS
        If flds.Any Then
            ' Folder locks are read from the Folder wrapper, while custom entity locks below come
            ' from server objects loaded just before the check.
            If flds.Any(Function(ent) DirectCast(ent.Key, Currency.Entities.Folder).Locked OrElse Not PdefsSupported(ent)) Then
                Throw New Exception("Folder(s) locked or not supporting property, failed update properties")
            End If
            loadPropVals(flds)
            Try
                Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderProperties(entIds.ToArray, buildPIPAs(propDefIds.ToArray, values.ToArray))
            Catch ex As Exception
                Throw New Exception("Error update folder property(s): " & ex.Message.ToErrorDescription)
            End Try
        End If

        '####### CUSTOM ENTITIES
        If ces.Count > 0 Then
            'load custom entities
            Dim custEnts = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(ces.Select(Function(ce) ce.Key.EntityIterationId).ToArray)
            ' Each custom entity is matched to its server object by iteration id, and First throws
            ' if the server returned no match.
            If ces.Any(Function(ent) custEnts.First(Function(ce) ce.Id = ent.Key.EntityIterationId).Locked OrElse Not PdefsSupported(ent)) Then
                Throw New Exception("Custom entity(s) locked or not supporting property, failed update properties")
            End If
            loadPropVals(ces)
            Try
                Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityProperties(entIds.ToArray, buildPIPAs(propDefIds.ToArray, values.ToArray))
            Catch ex As Exception
                Throw New Exception("Error update custom entity property(s): " & ex.Message.ToErrorDescription)
            End Try
        End If

        'Other entity types
        Dim otherEnts = ents.Keys.Where(Function(en) en.EntityClass.ServerId <> "FILE" AndAlso
                                                     en.EntityClass.ServerId <> "PRT" AndAlso
                                                     en.EntityClass.ServerId <> "ITEM" AndAlso
                                                     en.EntityClass.ServerId <> "CO" AndAlso
                                                     en.EntityClass.ServerId <> "FLDR" AndAlso
                                                     en.EntityClass.ServerId <> "CUSTENT").ToList
        ' Entities of other classes, excluding PRT, are returned without any write; they are taken
        ' from all keys, including those whose values were all pruned.
        If otherEnts.Any Then
            res.AddRange(otherEnts)
        End If

        ' Holds refreshed items, rewritten change orders and the untouched other entities, in that
        ' order.
        Return res.ToArray()
    End Function

#End Region

End Class
End Namespace
