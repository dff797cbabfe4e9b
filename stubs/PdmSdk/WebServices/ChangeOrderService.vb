' Stand-in for the PDM system's server/web services: the change order service (change orders, their records and attachments).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>Change orders: a change is made by EditChangeOrder, then UpdateChangeOrder.</summary>
	Public Class ChangeOrderService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function AddChangeOrder(number As String, title As String, description As String, approveDeadline As DateTime) As ChangeOrder
			Return Store.Write(Function(d)
								   If String.IsNullOrWhiteSpace(number) OrElse d.ChangeOrders.Any(Function(c) String.Equals(c.ChangeOrder.Num, number, StringComparison.OrdinalIgnoreCase)) Then
									   Throw New WebServiceException($"The change order number '{number}' is empty or taken")
								   End If
								   Dim changeOrder = New ChangeOrder With {.Id = d.NewId(), .Num = number, .Title = title, .Descr = description, .Deadline = approveDeadline,
									   .CreateUserName = d.UserName(UserId)}
								   d.ChangeOrders.Add(New ChangeOrderRecord With {.ChangeOrder = changeOrder})
								   Return changeOrder
							   End Function)
		End Function

		Public Function GetChangeOrdersByIds(changeOrderIds As Long()) As ChangeOrder()
			Return Store.Read(Function(d) changeOrderIds.Select(Function(id) Record(d, id).ChangeOrder).ToArray())
		End Function

		Private Shared Function Record(d As StoreData, id As Long) As ChangeOrderRecord
			Dim found = d.ChangeOrders.FirstOrDefault(Function(c) c.ChangeOrder.Id = id)
			If found Is Nothing Then Throw New WebServiceException($"No change order with id {id}")
			Return found
		End Function

		Public Function EditChangeOrder(changeOrderId As Long) As ChangeOrder
			Return Store.Write(Function(d)
								   Dim found = Record(d, changeOrderId)
								   If found.ChangeOrder.Locked Then Throw New WebServiceException($"Change order {found.ChangeOrder.Num} is locked")
								   found.InEdit = True
								   Return found.ChangeOrder
							   End Function)
		End Function

		''' <summary>
		''' Ends an edit: sets number, title, description and deadline, and adds or removes items, attachments (file
		''' ids), file records (file master ids) and custom objects. Arguments left Nothing change nothing.
		''' </summary>
		Public Function UpdateChangeOrder(changeOrderId As Long, number As String, title As String, description As String, approveDeadline As DateTime,
										  addItemMasterIds As Long(), deleteItemMasterIds As Long(), addAttachmentIds As Long(), deleteAttachmentIds As Long(),
										  addFileMasterIds As Long(), deleteFileMasterIds As Long(), addCustomEntityIds As Long(), deleteCustomEntityIds As Long(),
										  addComments As Object(), deleteCommentIds As Long(), addLinkIds As Long(), deleteLinkIds As Long(),
										  routingId As Long, addProperties As PropInstParam(), deletePropertyDefinitionIds As Long()) As ChangeOrder
			' The stub never uses addComments, deleteCommentIds, addLinkIds or deleteLinkIds, so
			' no comments or links are added or removed here, unlike the real service, which
			' applies the comments and links it is passed.
			Return Store.Write(Function(d)
								   Dim found = Record(d, changeOrderId)
								   If Not found.InEdit Then Throw New WebServiceException($"Change order {found.ChangeOrder.Num} is not open for edit")
								   Dim changeOrder = found.ChangeOrder
								   If Not String.IsNullOrWhiteSpace(number) Then changeOrder.Num = number
								   changeOrder.Title = title
								   changeOrder.Descr = description
								   changeOrder.Deadline = approveDeadline
								   UpdateRecords(d, found, "ITEM", addItemMasterIds, deleteItemMasterIds)
								   UpdateRecords(d, found, "FILE", addFileMasterIds, deleteFileMasterIds)
								   UpdateRecords(d, found, "CUSTENT", addCustomEntityIds, deleteCustomEntityIds)
								   For Each id In If(addAttachmentIds, {})
									   d.FileVersion(id)
									   If Not found.AttachmentIds.Contains(id) Then found.AttachmentIds.Add(id)
								   Next
								   found.AttachmentIds.RemoveAll(Function(id) If(deleteAttachmentIds, {}).Contains(id))
								   d.WriteProperties("CO", changeOrder.Id, addProperties)
								   found.InEdit = False
								   Return changeOrder
							   End Function)
		End Function

		Private Shared Sub UpdateRecords(d As StoreData, found As ChangeOrderRecord, entityClassId As String, add As Long(), delete As Long())
			For Each masterId In If(add, {})
				Select Case entityClassId
					Case "ITEM" : d.LatestItem(masterId)
					Case "FILE" : d.LatestFile(masterId)
					Case "CUSTENT" : If Not d.CustomEntities.Any(Function(c) c.Id = masterId) Then Throw New WebServiceException($"No custom object with id {masterId}")
				End Select
				If Not found.Records.Any(Function(r) r.EntClassId = entityClassId AndAlso r.MasterId = masterId) Then found.Records.Add(New EntityRef With {.EntClassId = entityClassId, .MasterId = masterId})
			Next
			found.Records.RemoveAll(Function(r) r.EntClassId = entityClassId AndAlso If(delete, {}).Contains(r.MasterId))
		End Sub

		Public Function UpdateChangeOrderProperties(changeOrderIds As Long(), properties As PropInstParamArray()) As ChangeOrder()
			Return Store.Write(Function(d) changeOrderIds.Select(Function(id, i)
																		 Dim found = Record(d, id)
																		 d.WriteProperties("CO", id, properties(i).Items)
																		 Return found.ChangeOrder
																	 End Function).ToArray())
		End Function

		Public Function GetChangeOrderGroupByChangeOrderId(changeOrderId As Long) As ChangeOrderGrp
			Return Store.Read(Function(d)
								  Dim found = Record(d, changeOrderId)
								  Return New ChangeOrderGrp With {.AttmtIdArray = found.AttachmentIds.ToArray()}
							  End Function)
		End Function

		''' <summary>The records of a class on change orders, as latest iteration ids (file versions, item iterations, custom object ids).</summary>
		Public Function GetAssociationsByChangeOrderIDs(changeOrderIds As Long(), entityClassId As String) As ChangeOrderEntAssoc()
			Return Store.Read(Function(d) changeOrderIds.Select(Function(id)
																		Dim ids = Record(d, id).Records.Where(Function(r) r.EntClassId = entityClassId).Select(Function(r)
																																	   Select Case r.EntClassId
																																		   Case "ITEM" : Return d.LatestItem(r.MasterId).Item.Id
																																		   Case "FILE" : Return d.LatestFile(r.MasterId).File.Id
																																		   Case Else : Return r.MasterId
																																	   End Select
																																   End Function).ToArray()
																		Return New ChangeOrderEntAssoc With {.ChangeOrderId = id, .EntClassId = entityClassId, .EntIdArray = If(ids.Any(), ids, Nothing)}
																	End Function).ToArray())
		End Function

		Public Function FindChangeOrdersBySearchConditions(conditions As SrchCond(), sortConditions As Object(), ByRef bookmark As String, ByRef searchStatus As SrchStatus) As ChangeOrder()
			' sortConditions is ignored: hits always come back ordered by change order number,
			' whereas the real service orders them by the sort conditions given.
			Dim hits = Store.Read(Function(d) d.ChangeOrders.Where(Function(c) d.Meets("CO", c.ChangeOrder.Id, conditions)).Select(Function(c) c.ChangeOrder).OrderBy(Function(c) c.Num).ToList())
			Return StoreData.Page(hits, bookmark, searchStatus)
		End Function

	End Class

End Namespace
