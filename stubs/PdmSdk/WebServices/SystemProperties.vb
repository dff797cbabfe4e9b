' Stand-in for the PDM system's server/web services: the system property definitions and the values the server computes for them.
Imports System.Text.RegularExpressions

Namespace Autodesk.Connectivity.WebServices

	Friend Class SystemPropertyDefinition
		Public Property SysName As String
		Public Property DispName As String
		Public Property Typ As DataType
		Public Property Classes As String()
		''' <summary>True when the value lives in an entity field that a property write changes.</summary>
		Public Property Writable As Boolean
	End Class

	''' <summary>
	''' The system properties the callers read by system name. Their values are computed from the entity
	''' (name, state, revision, category, ...); EquivalenceValue and Thumbnail are kept like user values.
	''' </summary>
	Friend Module SystemProperties

		Private Function Def(sysName As String, dispName As String, typ As DataType, classes As String, Optional writable As Boolean = False) As SystemPropertyDefinition
			Return New SystemPropertyDefinition With {.SysName = sysName, .DispName = dispName, .Typ = typ, .Classes = classes.Split(","c), .Writable = writable}
		End Function

		Friend ReadOnly Definitions As SystemPropertyDefinition() = {
			Def("Name", "Name", DataType.Text, "FILE,FLDR,ITEM,CO,CUSTENT"),
			Def("ClientFileName", "File Name", DataType.Text, "FILE"),
			Def("Extension", "File Extension", DataType.Text, "FILE"),
			Def("Classification", "Classification", DataType.Text, "FILE"),
			Def("Provider", "Provider", DataType.Text, "FILE"),
			Def("Thumbnail", "Thumbnail", DataType.Image, "FILE"),
			Def("FolderPath", "Folder Path", DataType.Text, "FILE,FLDR"),
			Def("ItemLinked", "Item Linked", DataType.Bool, "FILE"),
			Def("State", "State", DataType.Text, "FILE,FLDR,ITEM,CO,CUSTENT"),
			Def("State(Ver)", "State (Historical)", DataType.Text, "FILE,ITEM"),
			Def("LifeCycleDefinition", "Lifecycle Definition", DataType.Text, "FILE,FLDR,ITEM,CUSTENT"),
			Def("Revision", "Revision", DataType.Text, "FILE,ITEM"),
			Def("RevisionDefinition", "Revision Scheme", DataType.Text, "FILE,ITEM"),
			Def("CategoryName", "Category Name", DataType.Text, "FILE,FLDR,ITEM,CUSTENT"),
			Def("CreateUserName", "Created By", DataType.Text, "FILE,FLDR,ITEM,CO,CUSTENT"),
			Def("LastModifiedUserName", "Modified By", DataType.Text, "FILE,ITEM,CO"),
			Def("Number", "Number", DataType.Text, "ITEM", True),
			Def("Title(Item,CO)", "Title", DataType.Text, "ITEM,CO", True),
			Def("Description(Item,CO)", "Description", DataType.Text, "ITEM,CO", True),
			Def("Units", "Units", DataType.Text, "ITEM", True),
			Def("EquivalenceValue", "Equivalence Value", DataType.Text, "ITEM"),
			Def("FileLinkState", "Link Status", DataType.Numeric, "ITEM"),
			Def("ApproveDeadline", "Approval Deadline", DataType.DateTime, "CO", True),
			Def("CustomEntityName", "Custom Object Name", DataType.Text, "CUSTENT", True)
		}

		Friend Function Find(sysName As String) As SystemPropertyDefinition
			Return Definitions.FirstOrDefault(Function(d) d.SysName = sysName)
		End Function

		''' <summary>The content source a file name belongs to, by its extension.</summary>
		Friend Function ProviderOf(d As StoreData, fileName As String) As String
			Dim extension = IO.Path.GetExtension(If(fileName, "")).TrimStart("."c).ToLowerInvariant()
			Select Case extension
				Case "ipt", "iam", "idw", "ipn", "ide"
					Return "Inventor"
				Case "dwg", "dxf"
					Return "AutoCAD"
				Case Else
					Return "IFilter"
			End Select
		End Function

		''' <summary>"DesignVisualization" gives "Design Visualization".</summary>
		Private Function Words(value As Object) As String
			Return Regex.Replace(value.ToString(), "(?<=[a-z])(?=[A-Z])", " ")
		End Function

		''' <summary>Computes the value of a system property; False when it is not computed (then a kept value applies).</summary>
		Friend Function TryCompute(d As StoreData, entityClassId As String, entityId As Long, sysName As String, ByRef value As Object) As Boolean
			value = Nothing
			Select Case entityClassId
				Case "FILE"
					Dim record = d.Files.FirstOrDefault(Function(f) f.File.Id = entityId)
					If record Is Nothing Then Return False
					Dim file = record.File
					Select Case sysName
						Case "Name", "ClientFileName" : value = file.Name
						Case "Extension" : value = IO.Path.GetExtension(file.Name).TrimStart("."c)
						Case "Classification" : value = Words(file.FileClass)
						Case "Provider" : value = ProviderOf(d, file.Name)
						Case "FolderPath" : value = d.FolderById(file.FolderId).FullName
						Case "ItemLinked" : value = d.Items.Any(Function(i) i.Committed AndAlso i.FileLinks.Any(Function(l) d.Files.Any(Function(f) f.File.Id = l.CldFileId AndAlso f.File.MasterId = file.MasterId)))
						' State (Historical) gives the file's current lifecycle state here, the
						' same value as State; in Vault it is the state that the version had.
						Case "State", "State(Ver)" : value = file.FileLfCyc?.LfCycStateName
						Case "LifeCycleDefinition" : value = If(file.FileLfCyc Is Nothing OrElse file.FileLfCyc.LfCycDefId <= 0, Nothing, d.LifeCycleById(file.FileLfCyc.LfCycDefId).DispName)
						Case "Revision" : value = file.FileRev?.Label
						Case "RevisionDefinition" : value = If(file.FileRev Is Nothing, Nothing, d.RevisionDefinitionById(file.FileRev.RevDefId)?.DispName)
						Case "CategoryName" : value = file.Cat?.CatName
						Case "CreateUserName", "LastModifiedUserName" : value = file.CreateUserName
						Case Else : Return False
					End Select
				Case "FLDR"
					Dim folder = d.Folders.FirstOrDefault(Function(f) f.Id = entityId)
					If folder Is Nothing Then Return False
					Select Case sysName
						Case "Name" : value = folder.Name
						Case "FolderPath" : value = folder.FullName
						Case "State" : value = folder.LfCyc?.LfCycStateName
						Case "LifeCycleDefinition" : value = If(folder.LfCyc Is Nothing OrElse folder.LfCyc.LfCycDefId <= 0, Nothing, d.LifeCycleById(folder.LfCyc.LfCycDefId).DispName)
						Case "CategoryName" : value = folder.Cat?.CatName
						Case "CreateUserName" : value = folder.CreateUserName
						Case Else : Return False
					End Select
				Case "ITEM"
					Dim record = d.Items.FirstOrDefault(Function(i) i.Item.Id = entityId)
					If record Is Nothing Then Return False
					Dim item = record.Item
					Select Case sysName
						Case "Name", "Number" : value = item.ItemNum
						Case "Title(Item,CO)" : value = item.Title
						Case "Description(Item,CO)" : value = item.Detail
						Case "Units" : value = d.Units.FirstOrDefault(Function(u) u.Id = item.UnitId)?.UnitName
						' As for files, State (Historical) of an item gives its current state
						' here, not the state of that iteration.
						Case "State", "State(Ver)" : value = item.LfCyc?.LfCycStateName
						Case "LifeCycleDefinition" : value = If(item.LfCyc Is Nothing OrElse item.LfCyc.LfCycDefId <= 0, Nothing, d.LifeCycleById(item.LfCyc.LfCycDefId).DispName)
						Case "Revision" : value = item.RevNum
						Case "RevisionDefinition" : value = d.RevisionDefinitionById(item.RevDefId)?.DispName
						Case "CategoryName" : value = item.CatName
						Case "CreateUserName" : value = item.CreateUserName
						Case "LastModifiedUserName" : value = item.LastModUserName
						Case "FileLinkState" : value = If(ItemLinksAreLatest(d, record), 1L, 0L)
						Case Else : Return False
					End Select
				Case "CO"
					Dim record = d.ChangeOrders.FirstOrDefault(Function(c) c.ChangeOrder.Id = entityId)
					If record Is Nothing Then Return False
					Dim changeOrder = record.ChangeOrder
					Select Case sysName
						Case "Name" : value = changeOrder.Num
						Case "Title(Item,CO)" : value = changeOrder.Title
						Case "Description(Item,CO)" : value = changeOrder.Descr
						Case "ApproveDeadline" : value = changeOrder.Deadline
						' A change order has only two states in this stub: Open for state id 0 and
						' Closed for any other id. Vault's change order workflow has more states.
						Case "State" : value = If(changeOrder.StateId = 0, "Open", "Closed")
						Case "CreateUserName" : value = changeOrder.CreateUserName
						' Modified By of a change order gives its creator in this stub. Vault
						' reports the user who last modified the change order.
						Case "LastModifiedUserName" : value = changeOrder.CreateUserName
						Case Else : Return False
					End Select
				Case "CUSTENT"
					Dim customEntity = d.CustomEntities.FirstOrDefault(Function(c) c.Id = entityId)
					If customEntity Is Nothing Then Return False
					Select Case sysName
						Case "Name", "CustomEntityName" : value = customEntity.Name
						Case "State" : value = customEntity.LfCyc?.LfCycStateName
						Case "LifeCycleDefinition" : value = If(customEntity.LfCycDefId <= 0, Nothing, d.LifeCycleById(customEntity.LfCycDefId).DispName)
						Case "CategoryName" : value = customEntity.Cat?.CatName
						Case "CreateUserName" : value = d.UserName(customEntity.CreateUserId)
						Case Else : Return False
					End Select
				Case Else
					Return False
			End Select
			Return True
		End Function

		''' <summary>True when every file an item iteration links to is the file's latest version.</summary>
		Friend Function ItemLinksAreLatest(d As StoreData, record As ItemRecord) As Boolean
			Return record.FileLinks.All(Function(l)
											Dim version = d.Files.FirstOrDefault(Function(f) f.File.Id = l.CldFileId)
											Return version IsNot Nothing AndAlso d.LatestFile(version.File.MasterId).File.Id = version.File.Id
										End Function)
		End Function

		''' <summary>Writes a writable system property into its entity field; False when the property is not one.</summary>
		Friend Function TryWrite(d As StoreData, entityClassId As String, entityId As Long, sysName As String, value As Object) As Boolean
			Dim definition = Find(sysName)
			If definition Is Nothing OrElse Not definition.Writable Then Return False
			Dim text = If(value Is Nothing, Nothing, value.ToString())
			Select Case entityClassId
				Case "ITEM"
					Dim item = d.ItemIteration(entityId).Item
					Select Case sysName
						Case "Number" : item.ItemNum = text
						Case "Title(Item,CO)" : item.Title = text
						Case "Description(Item,CO)" : item.Detail = text
						Case "Units"
							Dim unit = d.Units.FirstOrDefault(Function(u) u.UnitName = text OrElse u.Abbreviation = text)
							If unit Is Nothing Then Throw New WebServiceException($"No unit of measure '{text}'")
							d.SetItemUnit(item, unit.Id)
						Case Else : Return False
					End Select
				Case "CO"
					Dim changeOrder = d.ChangeOrders.First(Function(c) c.ChangeOrder.Id = entityId).ChangeOrder
					Select Case sysName
						Case "Title(Item,CO)" : changeOrder.Title = text
						Case "Description(Item,CO)" : changeOrder.Descr = text
						Case "ApproveDeadline" : changeOrder.Deadline = CDate(value)
						Case Else : Return False
					End Select
				Case "CUSTENT"
					If sysName <> "CustomEntityName" Then Return False
					d.CustomEntities.First(Function(c) c.Id = entityId).Name = text
				Case Else
					Return False
			End Select
			Return True
		End Function

	End Module

End Namespace
