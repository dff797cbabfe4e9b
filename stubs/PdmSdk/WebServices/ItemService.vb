' Stand-in for the PDM system's server/web services: the item service (items, revisions, BOM, file links, attachments, item updates).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>
	''' Items: an item has revisions, a revision has iterations. Changes are made on an edit copy (EditItems,
	''' AddItemRevision, UpdateAttachments, ...) and become the latest iteration with UpdateAndCommitItems, or are
	''' dropped with UndoEditItems.
	''' </summary>
	Public Class ItemService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>Raised by UpdateItemLifeCycleStates for every change of item states.</summary>
		Public Shared ReadOnly Property UpdateItemLifecycleStateEvents As New WebServiceCommandEvents(Of UpdateItemLifeCycleStateCommandEventArgs)

#Region "Reading"

		Public Function GetItemsByIds(itemIds As Long()) As Item()
			Return Store.Read(Function(d) itemIds.Select(Function(id) d.ItemIteration(id).Item).ToArray())
		End Function

		Public Function GetLatestItemByItemMasterId(itemMasterId As Long) As Item
			Return Store.Read(Function(d) d.LatestItem(itemMasterId).Item)
		End Function

		Public Function GetLatestItemsByItemMasterIds(itemMasterIds As Long()) As Item()
			Return Store.Read(Function(d) itemMasterIds.Select(Function(id) d.LatestItem(id).Item).ToArray())
		End Function

		Public Function GetLatestItemByItemNumber(itemNumber As String) As Item
			Return Store.Read(Function(d)
								  Dim record = d.LatestItems().FirstOrDefault(Function(i) String.Equals(i.Item.ItemNum, itemNumber, StringComparison.OrdinalIgnoreCase))
								  If record Is Nothing Then Throw New WebServiceException($"No item {itemNumber}")
								  Return record.Item
							  End Function)
		End Function

		''' <summary>The latest iterations of the items linked to any version of the file.</summary>
		Public Function GetItemsByFileId(fileId As Long) As Item()
			Return Store.Read(Function(d)
								  Dim masterId = d.FileVersion(fileId).File.MasterId
								  Return d.LatestItems().Where(Function(i) i.FileLinks.Any(Function(l) d.Files.Any(Function(f) f.File.Id = l.CldFileId AndAlso f.File.MasterId = masterId))).Select(Function(i) i.Item).ToArray()
							  End Function)
		End Function

		''' <summary>All committed iterations of an item, oldest first.</summary>
		Public Function GetItemHistoryByItemMasterId(itemMasterId As Long, historyType As Integer) As Item()
			' historyType is never read in this stub, so every committed iteration of the master
			' comes back oldest first, whereas the real service chooses which history to return by
			' that type.
			Return Store.Read(Function(d) d.Items.Where(Function(i) i.Committed AndAlso i.Item.MasterId = itemMasterId).OrderBy(Function(i) i.Item.Id).Select(Function(i) i.Item).ToArray())
		End Function

		''' <summary>
		''' sortConditions is never read in this stub, so hits are always ordered by item number,
		''' whereas the real service sorts them by the given conditions.
		''' </summary>
		Public Function FindItemRevisionsBySearchConditions(conditions As SrchCond(), sortConditions As Object(), latestOnly As Boolean, ByRef bookmark As String, ByRef searchStatus As SrchStatus) As Item()
			Dim hits = Store.Read(Function(d)
									  Dim candidates = If(latestOnly, d.LatestItems(), d.Items.Where(Function(i) i.Committed))
									  Return candidates.Where(Function(i) d.Meets("ITEM", i.Item.Id, conditions)).Select(Function(i) i.Item).OrderBy(Function(i) i.ItemNum).ToList()
								  End Function)
			Return StoreData.Page(hits, bookmark, searchStatus)
		End Function

		Public Function GetAllUnitsOfMeasure() As UnitOfMeasure()
			Return Store.Read(Function(d) d.Units.ToArray())
		End Function

		Public Function GetUnitOfMeasureById(unitId As Long) As UnitOfMeasure
			Return Store.Read(Function(d)
								  Dim unit = d.Units.FirstOrDefault(Function(u) u.Id = unitId)
								  If unit Is Nothing Then Throw New WebServiceException($"No unit of measure with id {unitId}")
								  Return unit
							  End Function)
		End Function

#End Region

#Region "Editing"

		''' <summary>A new item in the category (0: the default), open for edit; number it with AddItemNumbers, then commit.</summary>
		Public Function AddItemRevision(categoryId As Long) As Item
			Return Store.Write(Function(d) d.AddItem(categoryId, UserId).Item)
		End Function

		''' <summary>Numbers items from numbering schemes; fieldInputs fill each scheme's free-text and list fields.</summary>
		Public Function AddItemNumbers(itemMasterIds As Long(), numberingSchemeIds As Long(), fieldInputs As StringArray(), ByRef restrictions As ProductRestric()) As ItemNum()
			restrictions = New ProductRestric() {}
			Return Store.Write(Function(d) itemMasterIds.Select(Function(masterId, i)
																	   Dim number = d.GenerateNumber(numberingSchemeIds(i), fieldInputs(i)?.Items)
																	   If d.LatestItems().Any(Function(x) x.Item.MasterId <> masterId AndAlso String.Equals(x.Item.ItemNum, number, StringComparison.OrdinalIgnoreCase)) Then
																		   Throw New WebServiceException($"The item number {number} is taken")
																	   End If
																	   For Each record In d.Items.Where(Function(x) x.Item.MasterId = masterId AndAlso Not x.Committed)
																		   record.Item.ItemNum = number
																					   Next
																	   Return New ItemNum With {.ItemNum1 = number}
																   End Function).ToArray())
		End Function

		''' <summary>Opens revisions for edit: one edit copy each, made from the revision's latest iteration.</summary>
		Public Function EditItems(itemRevisionIds As Long()) As Item()
			Return Store.Write(Function(d) itemRevisionIds.Select(Function(revId) d.EditCopy(revId, UserId).Item).ToArray())
		End Function

		Public Sub UndoEditItems(itemIds As Long())
			Store.Write(Sub(d)
							For Each id In itemIds
								Dim record = d.RequireEditCopy(id, UserId)
								d.Items.Remove(record)
								d.PropertyValues.RemoveAll(Function(v) v.EntityId = id)
							Next
						End Sub)
		End Sub

		''' <summary>Commits edit copies, with the number, title, description and unit of the given items.</summary>
		Public Function UpdateAndCommitItems(items As Item()) As Item()
			Return Store.Write(Function(d) items.Select(Function(given)
																Dim record = d.RequireEditCopy(given.Id, UserId)
																If String.IsNullOrWhiteSpace(given.ItemNum) Then Throw New WebServiceException("An item needs a number")
																If d.LatestItems().Any(Function(x) x.Item.MasterId <> record.Item.MasterId AndAlso String.Equals(x.Item.ItemNum, given.ItemNum, StringComparison.OrdinalIgnoreCase)) Then
																	Throw New WebServiceException($"The item number {given.ItemNum} is taken")
																End If
																record.Item.ItemNum = given.ItemNum
																record.Item.Title = given.Title
																record.Item.Detail = given.Detail
																If given.UnitId > 0 Then d.SetItemUnit(record.Item, given.UnitId)
																record.Item.EditUserId = 0
																				record.Item.LastModUserName = d.UserName(UserId)
																record.Committed = True
																Return record.Item
															End Function).ToArray())
		End Function

		''' <summary>Writes property values of items: on the user's edit copies of the revisions (made when missing).</summary>
		Public Function UpdateItemProperties(itemRevisionIds As Long(), properties As PropInstParamArray()) As Item()
			Return Store.Write(Function(d) itemRevisionIds.Select(Function(revId, i)
																		  Dim record = d.EditCopy(revId, UserId)
																		  d.WriteProperties("ITEM", record.Item.Id, properties(i).Items)
																		  Return record.Item
																	  End Function).ToArray())
		End Function

		''' <summary>Adds or removes user properties of items: a new committed iteration each.</summary>
		Public Function UpdateItemPropertyDefinitions(itemMasterIds As Long(), addedPropDefIds As Long(), removedPropDefIds As Long(), comment As String) As Item()
			Return Store.Write(Function(d) itemMasterIds.Select(Function(masterId)
																		Dim record = d.NewItemIteration(d.LatestItem(masterId), True, UserId)
																		For Each id In If(addedPropDefIds, {})
																			If d.StoredValue(record.Item.Id, id) Is Nothing Then d.SetStoredValue(record.Item.Id, id, d.PropertyDefinition(id).Def.DfltVal)
																		Next
																		d.PropertyValues.RemoveAll(Function(v) v.EntityId = record.Item.Id AndAlso If(removedPropDefIds, {}).Contains(v.PropDefId))
																		Return record.Item
																	End Function).ToArray())
		End Function

		Public Function UpdateItemCategories(itemMasterIds As Long(), categoryIds As Long(), comment As String) As Item()
			Return Store.Write(Function(d) itemMasterIds.Select(Function(masterId, i)
																		Dim category = d.CategoryById(categoryIds(i))
																		Dim record = d.NewItemIteration(d.LatestItem(masterId), True, UserId)
																		record.Item.CatId = category.Cat.Id
																		record.Item.CatName = category.Cat.Name
																		record.Item.Comm = comment
																		Return record.Item
																	End Function).ToArray())
		End Function

		''' <summary>
		''' Moves items to other states of their lifecycles: a new iteration each. Raises UpdateItemLifecycleStateEvents
		''' (GetRestrictions, Pre, Post); a restriction stops the whole change with a WebServiceException.
		''' </summary>
		Public Function UpdateItemLifeCycleStates(itemMasterIds As Long(), toStateIds As Long(), comment As String) As Item()
			Dim args = New UpdateItemLifeCycleStateCommandEventArgs With {.ItemMasterIds = itemMasterIds, .ToStateIds = toStateIds, .Comment = comment}
			Return UpdateItemLifecycleStateEvents.Run(Me, args, Function() Store.Write(Function(d) itemMasterIds.Select(Function(masterId, i)
																															   Dim latest = d.LatestItem(masterId)
																															   Dim state = d.TargetState(latest.Item.LfCyc, toStateIds(i))
																															   Dim record = d.NewItemIteration(latest, True, UserId)
																															   d.SetItemLfCyc(record.Item, state.LfCycDefId, state.Id)
																															   record.Item.Comm = comment
																															   Return record.Item
																														   End Function).ToArray()))
		End Function

		''' <summary>Gives items another lifecycle (definition id 0: none) in the given states: a new iteration each.</summary>
		Public Function UpdateItemLifeCycleDefinitions(itemMasterIds As Long(), lifeCycleDefinitionIds As Long(), lifeCycleStateIds As Long(), comment As String) As Item()
			Return Store.Write(Function(d) itemMasterIds.Select(Function(masterId, i)
																		Dim record = d.NewItemIteration(d.LatestItem(masterId), True, UserId)
																		d.SetItemLfCyc(record.Item, lifeCycleDefinitionIds(i), lifeCycleStateIds(i))
																		record.Item.Comm = comment
																		Return record.Item
																	End Function).ToArray())
		End Function

		''' <summary>Starts new revisions of items with the given scheme and label: the first iteration of each.</summary>
		Public Function UpdateRevisionDefinitionAndNumbers(itemIds As Long(), revisionDefinitionIds As Long(), revisions As String(), comment As String) As Item()
			Return Store.Write(Function(d) itemIds.Select(Function(itemId, i)
																		Dim record = d.NewItemIteration(d.LatestItem(d.ItemIteration(itemId).Item.MasterId), True, UserId, newRevision:=True)
																		record.Item.RevDefId = revisionDefinitionIds(i)
																		record.Item.RevNum = revisions(i)
																		record.Item.Comm = comment
																		Return record.Item
																	End Function).ToArray())
		End Function

#End Region

#Region "Attachments"

		Public Function GetAttachmentsByItemIds(itemIds As Long()) As ItemAttmt()
			Return Store.Read(Function(d) itemIds.Select(Function(id) New ItemAttmt With {.ItemId = id, .AttmtArray = d.ItemIteration(id).Attachments.ToArray()}).ToArray())
		End Function

		''' <summary>Sets the attachments of a revision on the user's edit copy (made when missing); commit to keep them.</summary>
		Public Function UpdateAttachments(itemRevisionId As Long, attachments As Attmt()) As Item
			Return Store.Write(Function(d)
								   Dim record = d.EditCopy(itemRevisionId, UserId)
								   For Each attachment In If(attachments, {})
									   d.FileVersion(attachment.FileId)
								   Next
								   record.Attachments = If(attachments, {}).ToList()
								   Return record.Item
							   End Function)
		End Function

#End Region

#Region "BOM and file links"

		''' <summary>The BOM lines of item iterations (recurse: of their children too), children at their latest iterations.</summary>
		Public Function GetItemBOMAssociationsByItemIds(itemIds As Long(), recurse As Boolean) As ItemAssoc()
			Return Store.Read(Function(d)
								  Dim result As New List(Of ItemAssoc)
								  Dim pending As New Queue(Of Long)(itemIds)
								  Dim visited As New HashSet(Of Long)
								  While pending.Count > 0
									  Dim id = pending.Dequeue()
									  If Not visited.Add(id) Then Continue While
									  For Each line In d.BomOf(d.ItemIteration(id))
										  result.Add(line)
										  If recurse Then pending.Enqueue(line.CldItemID)
									  Next
								  End While
								  Return result.ToArray()
							  End Function)
		End Function

		''' <summary>
		''' The item with its children (Typ Child) and, unless OmitParents, the latest items whose BOM holds it
		''' (Typ Parent; UsgRevId is the parent's revision).
		''' </summary>
		Public Function GetItemBOMByItemIdAndDate(itemId As Long, [date] As DateTime, bomType As BOMTyp, options As BOMViewEditOptions) As ItemBOM
			' The date and bomType arguments are never read in this stub, so the BOM of the given
			' iteration is returned as it stands, whereas the real service builds the BOM for the
			' date and BOM type asked.
			Return Store.Read(Function(d)
								  Dim record = d.ItemIteration(itemId)
								  Dim lines = d.BomOf(record).ToList()
								  Dim items = New List(Of Item) From {record.Item}
								  items.AddRange(lines.Select(Function(l) d.ItemIteration(l.CldItemID).Item))
								  If (options And BOMViewEditOptions.OmitParents) = 0 Then
									  For Each parent In d.LatestItems().Where(Function(p) p.Bom.Any(Function(l) d.Items.Any(Function(c) c.Item.Id = l.CldItemID AndAlso c.Item.MasterId = record.Item.MasterId)))
										  For Each line In parent.Bom.Where(Function(l) d.Items.Any(Function(c) c.Item.Id = l.CldItemID AndAlso c.Item.MasterId = record.Item.MasterId))
											  Dim parentLine = VaultStore.Copy(line)
											  parentLine.Typ = ItemAssocType.Parent
											  parentLine.CldItemID = record.Item.Id
											  parentLine.UsgRevId = parent.Item.RevId
											  lines.Add(parentLine)
										  Next
										  items.Add(parent.Item)
									  Next
								  End If
								  Return New ItemBOM With {.ItemRevArray = items.ToArray(), .ItemAssocArray = lines.ToArray()}
							  End Function)
		End Function

		''' <summary>Adds, changes or deletes BOM lines of an edit copy.</summary>
		Public Function UpdateItemBOMAssociations(itemId As Long, changes As ItemAssocParam(), options As BOMViewEditOptions) As ItemBOM
			Store.Write(Sub(d)
							Dim record = d.RequireEditCopy(itemId, UserId)
							For Each change In changes
								Select Case change.EditAct
									Case BOMEditAction.Add
										Dim child = d.ItemIteration(change.CldItemID)
										If child.Item.MasterId = record.Item.MasterId Then Throw New WebServiceException("An item cannot hold itself")
										record.Bom.Add(New ItemAssoc With {.Id = d.NewId(), .Typ = ItemAssocType.Child, .ParItemID = record.Item.Id,
											.UsgRevId = record.Item.RevId, .CldItemID = child.Item.Id, .CldItemMasterID = child.Item.MasterId, .BOMOrder = change.BOMOrder,
											.PositionNum = change.PositionNum, .Quant = change.Quant, .UnitID = change.UnitID, .UnitSize = change.UnitSize,
											.InstCount = change.InstCount, .IsStatic = change.IsStatic, .IsIncluded = True})
									Case BOMEditAction.Update
										Dim line = record.Bom.FirstOrDefault(Function(l) l.Id = change.Id)
										If line Is Nothing Then Throw New WebServiceException($"No BOM line {change.Id} in item {record.Item.ItemNum}")
										If change.CldItemID > 0 Then
											line.CldItemID = change.CldItemID
											line.CldItemMasterID = d.ItemIteration(change.CldItemID).Item.MasterId
										End If
										line.BOMOrder = change.BOMOrder
										line.PositionNum = change.PositionNum
										line.Quant = change.Quant
										line.UnitID = change.UnitID
										line.UnitSize = change.UnitSize
										line.InstCount = change.InstCount
										line.IsStatic = change.IsStatic
										line.IsIncluded = change.IsIncluded
									Case BOMEditAction.Delete
										If record.Bom.RemoveAll(Function(l) l.Id = change.Id) = 0 Then Throw New WebServiceException($"No BOM line {change.Id} in item {record.Item.ItemNum}")
								End Select
							Next
						End Sub)
			Return GetItemBOMByItemIdAndDate(itemId, DateTime.Now, BOMTyp.Latest, BOMViewEditOptions.OmitParents)
		End Function

		''' <summary>Links file versions to an edit copy, as links of one kind (a file already linked keeps its link).</summary>
		Public Function AddFileLinks(itemId As Long, fileIds As Long(), linkType As ItemFileLnkTypOpt) As ItemFileAssoc()
			Return Store.Write(Function(d)
								   Dim record = d.RequireEditCopy(itemId, UserId)
								   For Each fileId In fileIds
									   Dim file = d.FileVersion(fileId).File
									   If record.FileLinks.Any(Function(l) d.FileVersion(l.CldFileId).File.MasterId = file.MasterId) Then Continue For
									   record.FileLinks.Add(New ItemFileAssoc With {.Id = d.NewId(), .ParItemId = record.Item.Id, .CldFileId = file.Id, .Typ = linkType})
								   Next
								   Return record.FileLinks.ToArray()
							   End Function)
		End Function

		''' <summary>The links of item iterations to files, of the kinds asked for.</summary>
		Public Function GetItemFileAssociationsByItemIds(itemIds As Long(), linkTypes As ItemFileLnkTypOpt) As ItemFileAssoc()
			Return Store.Read(Function(d) itemIds.SelectMany(Function(id) d.ItemIteration(id).FileLinks.Where(Function(l) (l.Typ And linkTypes) <> 0)).ToArray())
		End Function

#End Region

#Region "Item update from files"

		''' <summary>Starts an item update: the revisions' items are to take the latest versions of their linked files.</summary>
		Public Sub UpdatePromoteComponents(itemRevisionIds As Long(), assignAll As ItemAssignAll, requireMissingFiles As Boolean)
			Store.Write(Sub(d)
							d.Promotions.RemoveAll(Function(p) p.UserId = UserId)
							For Each revId In itemRevisionIds
								d.LatestOfRevision(revId)
							Next
							d.Promotions.Add(New PromoteRecord With {.Stamp = DateTime.Now, .UserId = UserId, .ItemRevIds = itemRevisionIds.ToList()})
						End Sub)
		End Sub

		''' <summary>The files of the update (latest versions): primary links first, the other links after.</summary>
		Public Function GetPromoteComponentOrder(ByRef timestamp As DateTime) As GetPromoteOrderResults
			Dim promotion = Store.Read(Function(d) Current(d))
			timestamp = promotion.Stamp
			Return Store.Read(Function(d)
								  Dim links = promotion.ItemRevIds.SelectMany(Function(revId) d.LatestOfRevision(revId).FileLinks).ToArray()
								  Dim latestOf = Function(l As ItemFileAssoc) d.LatestFile(d.FileVersion(l.CldFileId).File.MasterId).File.Id
								  Return New GetPromoteOrderResults With {
									  .PrimaryArray = links.Where(Function(l) l.Typ = ItemFileLnkTypOpt.Primary).Select(latestOf).Distinct().ToArray(),
									  .NonPrimaryArray = links.Where(Function(l) l.Typ <> ItemFileLnkTypOpt.Primary).Select(latestOf).Distinct().ToArray()}
							  End Function)
		End Function

		Private Function Current(d As StoreData) As PromoteRecord
			Dim promotion = d.Promotions.LastOrDefault(Function(p) p.UserId = UserId)
			If promotion Is Nothing Then Throw New WebServiceException("No item update started")
			Return promotion
		End Function

		''' <summary>Links the items of the update to these file versions (primary links), on edit copies.</summary>
		Public Sub PromoteComponents(timestamp As DateTime, fileIds As Long())
			Promote(fileIds)
		End Sub

		Public Sub PromoteComponentLinks(fileIds As Long())
			Promote(fileIds)
		End Sub

		Private Sub Promote(fileIds As Long())
			Store.Write(Sub(d)
							Dim promotion = Current(d)
							For Each revId In promotion.ItemRevIds
								Dim latest = d.LatestOfRevision(revId)
								For Each fileId In fileIds
									Dim masterId = d.FileVersion(fileId).File.MasterId
									Dim stale = latest.FileLinks.Where(Function(l) l.CldFileId <> fileId AndAlso d.FileVersion(l.CldFileId).File.MasterId = masterId).ToArray()
									If Not stale.Any() Then Continue For
									Dim edit = d.EditCopy(revId, UserId)
									For Each link In edit.FileLinks.Where(Function(l) d.FileVersion(l.CldFileId).File.MasterId = masterId)
										link.CldFileId = fileId
									Next
									If Not promotion.ChangedItemIds.Contains(edit.Item.Id) Then promotion.ChangedItemIds.Add(edit.Item.Id)
								Next
							Next
						End Sub)
		End Sub

		''' <summary>The items of the update: the changed ones open for edit (status 0), the unchanged ones at their latest (status 1).</summary>
		Public Function GetPromoteComponentsResults(timestamp As DateTime) As ItemsAndFiles
			Return Store.Write(Function(d)
								   Dim promotion = Current(d)
								   Dim items As New List(Of Item)
								   Dim statuses As New List(Of Integer)
								   For Each revId In promotion.ItemRevIds
									   Dim edit = d.Items.FirstOrDefault(Function(i) Not i.Committed AndAlso i.Item.RevId = revId AndAlso promotion.ChangedItemIds.Contains(i.Item.Id))
									   If edit IsNot Nothing Then
										   items.Add(edit.Item)
										   statuses.Add(0)
									   Else
										   items.Add(d.LatestOfRevision(revId).Item)
										   statuses.Add(1)
									   End If
								   Next
								   d.Promotions.Remove(promotion)
								   Return New ItemsAndFiles With {.ItemRevArray = items.ToArray(), .StatusArray = statuses.ToArray()}
							   End Function)
		End Function

#End Region

	End Class

End Namespace
