' Stand-in for the PDM system's server/web services: how the store makes items, their iterations and revisions.
Namespace Autodesk.Connectivity.WebServices

	''' <summary>An item update in progress (see ItemService.UpdatePromoteComponents).</summary>
	Friend Class PromoteRecord
		Public Property Stamp As DateTime
		Public Property UserId As Long
		Public Property ItemRevIds As New List(Of Long)
		Public Property ChangedItemIds As New List(Of Long)
	End Class

	Partial Friend Class StoreData

		Public Property Promotions As New List(Of PromoteRecord)

		''' <summary>The latest committed iteration of a revision.</summary>
		Friend Function LatestOfRevision(revId As Long) As ItemRecord
			Dim item = Items.Where(Function(i) i.Item.RevId = revId AndAlso i.Committed).OrderBy(Function(i) i.Item.Id).LastOrDefault()
			If item Is Nothing Then Throw New WebServiceException($"No item revision with id {revId}")
			Return item
		End Function

		Friend Function LatestItems() As IEnumerable(Of ItemRecord)
			Return Items.Where(Function(i) i.Committed).GroupBy(Function(i) i.Item.MasterId).Select(Function(g) g.OrderBy(Function(i) i.Item.Id).Last())
		End Function

		Friend Sub SetItemUnit(item As Item, unitId As Long)
			Dim unit = Units.FirstOrDefault(Function(u) u.Id = unitId)
			If unit Is Nothing Then Throw New WebServiceException($"No unit of measure with id {unitId}")
			item.UnitId = unit.Id
			item.Units = unit.UnitName
		End Sub

		Friend Sub SetItemLfCyc(item As Item, definitionId As Long, stateId As Long)
			item.LfCyc = LfCycOf(definitionId, stateId)
			item.LfCycStateId = item.LfCyc.LfCycStateId
			item.Lfcycmoddefid = item.LfCyc.LfCycDefId
			item.Locked = item.LfCyc.Released
		End Sub

		''' <summary>A new item (number not yet given), as an edit copy of the user.</summary>
		Friend Function AddItem(categoryId As Long, userId As Long) As ItemRecord
			Dim category = If(categoryId > 0, CategoryById(categoryId), DefaultCategory("ITEM"))
			Dim item = New Item With {.Id = NewId(), .MasterId = NewId(), .RevId = NewId(), .ItemNum = "", .RevDefId = category.RevDefId, .RevNum = FirstRevisionLabel(category.RevDefId),
				.CatId = category.Cat.Id, .CatName = category.Cat.Name, .EditUserId = userId,
				.CreateUserName = UserName(userId), .LastModUserName = UserName(userId)}
			SetItemLfCyc(item, category.LfCycDefId, 0)
			SetItemUnit(item, Units.First().Id)
			Dim record = New ItemRecord With {.Item = item, .Committed = False}
			Items.Add(record)
			Return record
		End Function

		''' <summary>
		''' A new iteration made from the latest of a revision (or, with newRevision, the first of a new revision),
		''' with its file links, BOM, attachments and values; committed at once unless it is an edit copy.
		''' </summary>
		Friend Function NewItemIteration(from As ItemRecord, committed As Boolean, userId As Long, Optional newRevision As Boolean = False) As ItemRecord
			If Not committed AndAlso Items.Any(Function(i) Not i.Committed AndAlso i.Item.MasterId = from.Item.MasterId) Then
				Dim editor = Items.First(Function(i) Not i.Committed AndAlso i.Item.MasterId = from.Item.MasterId).Item.EditUserId
				If editor <> userId Then Throw New WebServiceException($"Item {from.Item.ItemNum} is edited by {UserName(editor)}")
				Return Items.First(Function(i) Not i.Committed AndAlso i.Item.MasterId = from.Item.MasterId)
			End If
			Dim record = VaultStore.Copy(from)
			record.Item.Id = NewId()
			If newRevision Then record.Item.RevId = NewId()
			record.Committed = committed
			record.Item.EditUserId = If(committed, 0, userId)
			record.Item.LastModUserName = UserName(userId)
			For Each line In record.Bom
				line.Id = NewId()
				line.ParItemID = record.Item.Id
			Next
			For Each link In record.FileLinks
				link.Id = NewId()
				link.ParItemId = record.Item.Id
			Next
			Items.Add(record)
			CopyStoredValues(from.Item.Id, record.Item.Id)
			Return record
		End Function

		''' <summary>The edit copy of a revision that the user holds (made when there is none).</summary>
		Friend Function EditCopy(revId As Long, userId As Long) As ItemRecord
			Dim edit = Items.FirstOrDefault(Function(i) Not i.Committed AndAlso i.Item.RevId = revId)
			If edit IsNot Nothing Then
				If edit.Item.EditUserId <> userId Then Throw New WebServiceException($"Item {edit.Item.ItemNum} is edited by {UserName(edit.Item.EditUserId)}")
				Return edit
			End If
			Return NewItemIteration(LatestOfRevision(revId), False, userId)
		End Function

		Friend Function RequireEditCopy(itemId As Long, userId As Long) As ItemRecord
			Dim record = ItemIteration(itemId)
			If record.Committed OrElse record.Item.EditUserId <> userId Then Throw New WebServiceException($"Item {record.Item.ItemNum} is not open for edit by {UserName(userId)}")
			Return record
		End Function

		''' <summary>The BOM lines of an item iteration as associations, with the child's latest iteration.</summary>
		Friend Function BomOf(record As ItemRecord) As IEnumerable(Of ItemAssoc)
			Return record.Bom.Select(Function(l)
										 Dim line = VaultStore.Copy(l)
										 Dim child = Items.FirstOrDefault(Function(i) i.Item.Id = l.CldItemID)
										 If child IsNot Nothing Then line.CldItemID = LatestItem(child.Item.MasterId).Item.Id
										 Return line
									 End Function).OrderBy(Function(l) l.BOMOrder)
		End Function

	End Class

End Namespace
