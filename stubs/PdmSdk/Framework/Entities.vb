' Stand-in for the PDM system's client SDK: the currency entities, wrapping the web-service data classes.
Imports System.Drawing
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports ACW = Autodesk.Connectivity.WebServices

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

	''' <summary>An entity of the vault: a file version, folder, item revision, change order or custom object.</summary>
	Public Interface IEntity
		ReadOnly Property EntityClass As EntityClass
		''' <summary>The id of the version/iteration (the folder's id for folders).</summary>
		ReadOnly Property EntityIterationId As Long
		''' <summary>The id shared by all versions/iterations (the folder's id for folders).</summary>
		ReadOnly Property EntityMasterId As Long
		ReadOnly Property EntityName As String
		''' <summary>The same as EntityIterationId: the id the server's per-entity records (property values, links) use.</summary>
		ReadOnly Property EntityId As Long
	End Interface

	''' <summary>The class of an entity; Id and ServerId are the server's class id (FILE, FLDR, ITEM, CO, CUSTENT).</summary>
	Public Class EntityClass

		Friend Sub New(serverId As String, name As String)
			Me.ServerId = serverId
			Me.Name = name
		End Sub

		Public ReadOnly Property ServerId As String
		''' <summary>The class's name; for custom objects the name of their definition.</summary>
		Public ReadOnly Property Name As String

		Public ReadOnly Property Id As String
			Get
				Return ServerId
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return ServerId
		End Function

		Friend Shared ReadOnly File As New EntityClass("FILE", "File")
		Friend Shared ReadOnly Folder As New EntityClass("FLDR", "Folder")
		Friend Shared ReadOnly Item As New EntityClass("ITEM", "Item")
		Friend Shared ReadOnly ChangeOrder As New EntityClass("CO", "ChangeOrder")

	End Class

	''' <summary>The category of an entity.</summary>
	Public Class EntityCategory

		Public Sub New(id As Long, color As Color, name As String, systemName As String, description As String, entityClassIds As String(), isDefault As Boolean, isActive As Boolean)
			Me.ID = id
			Me.Color = color
			Me.Name = name
			Me.SystemName = systemName
			Me.Description = description
			Me.EntityClassIds = entityClassIds
			Me.IsDefault = isDefault
			Me.IsActive = isActive
		End Sub

		Friend Sub New(category As ACW.CatInfo)
			Me.New(If(category?.CatId, -1), Framework.Currency.ImageInfo.ColorOf(category?.CatName), If(category?.CatName, ""), If(category?.CatName, ""), "", Nothing, False, True)
		End Sub

		Public ReadOnly Property ID As Long
		Friend ReadOnly Property Color As Color
		Public ReadOnly Property Name As String
		Friend ReadOnly Property SystemName As String
		Friend ReadOnly Property Description As String
		Friend ReadOnly Property EntityClassIds As String()
		Public ReadOnly Property IsDefault As Boolean
		Friend ReadOnly Property IsActive As Boolean
	End Class

	''' <summary>The lifecycle facts of an entity.</summary>
	Public Class LifecycleInfo

		Friend Sub New(lifeCycle As ACW.EntLfCyc)
			DefinitionId = If(lifeCycle?.LfCycDefId, 0)
			StateName = If(lifeCycle?.LfCycStateName, "")
		End Sub

		Public ReadOnly Property DefinitionId As Long
		Public ReadOnly Property StateName As String
	End Class

	''' <summary>A lifecycle definition as an entity names it.</summary>
	Public Class LifeCycleDefinition

		Friend Sub New(displayName As String)
			Me.DisplayName = displayName
		End Sub

		Public ReadOnly Property DisplayName As String
	End Class

	''' <summary>A lifecycle state as an entity names it.</summary>
	Public Class LifeCycleState

		Friend Sub New(displayName As String)
			Me.DisplayName = displayName
		End Sub

		Public ReadOnly Property DisplayName As String
	End Class

	''' <summary>The revision of a file version: its label and revision scheme.</summary>
	Public Class RevisionInfo

		Friend Sub New(revision As ACW.FileRev)
			RevisionLabel = If(revision?.Label, "")
			RevSchemaId = If(revision?.RevDefId, 0)
		End Sub

		Public ReadOnly Property RevisionLabel As String
		Public ReadOnly Property RevSchemaId As Long
	End Class

	''' <summary>One version of a file.</summary>
	Public Class FileIteration
		Implements IEntity

		Private ReadOnly _file As ACW.File

		Public Sub New(connection As Connection, file As ACW.File)
			If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
			Me.Connection = connection
			_file = file
		End Sub

		Friend ReadOnly Property Connection As Connection

		Public ReadOnly Property EntityClass As EntityClass Implements IEntity.EntityClass
			Get
				Return EntityClass.File
			End Get
		End Property

		Public ReadOnly Property EntityIterationId As Long Implements IEntity.EntityIterationId
			Get
				Return _file.Id
			End Get
		End Property

		Public ReadOnly Property EntityMasterId As Long Implements IEntity.EntityMasterId
			Get
				Return _file.MasterId
			End Get
		End Property

		Public ReadOnly Property EntityName As String Implements IEntity.EntityName
			Get
				Return _file.Name
			End Get
		End Property

		Public ReadOnly Property EntityId As Long Implements IEntity.EntityId
			Get
				Return _file.Id
			End Get
		End Property

		Public ReadOnly Property FolderId As Long
			Get
				Return _file.FolderId
			End Get
		End Property

		Public ReadOnly Property IsCheckedOut As Boolean
			Get
				Return _file.CheckedOut
			End Get
		End Property

		Public ReadOnly Property CheckedOutUserId As Long
			Get
				Return _file.CkOutUserId
			End Get
		End Property

		Public ReadOnly Property IsLocked As Boolean
			Get
				Return _file.Locked
			End Get
		End Property

		Public ReadOnly Property IsHidden As Boolean
			Get
				Return _file.Hidden
			End Get
		End Property

		Public ReadOnly Property FileClassification As ACW.FileClassification
			Get
				Return _file.FileClass
			End Get
		End Property

		Public ReadOnly Property LastModifiedDate As DateTime
			Get
				Return _file.ModDate
			End Get
		End Property

		Public ReadOnly Property Category As EntityCategory
			Get
				Return New EntityCategory(_file.Cat)
			End Get
		End Property

		Public ReadOnly Property LifecycleInfo As LifecycleInfo
			Get
				Return New LifecycleInfo(_file.FileLfCyc)
			End Get
		End Property

		Public ReadOnly Property RevisionInfo As RevisionInfo
			Get
				Return New RevisionInfo(_file.FileRev)
			End Get
		End Property

		Public ReadOnly Property IsCheckedOutToCurrentUser As Boolean
			Get
				Return _file.CheckedOut AndAlso _file.CkOutUserId = Connection.UserID
			End Get
		End Property

		''' <summary>The lifecycle definition of the version, named as the lifecycle service names it; Nothing without one.</summary>
		Public ReadOnly Property EntityLifeCycleDefinition As LifeCycleDefinition
			Get
				Dim definitionId = If(_file.FileLfCyc?.LfCycDefId, 0)
				If definitionId <= 0 Then Return Nothing
				Dim definition = Connection.WebServiceManager.LifeCycleService.GetAllLifeCycleDefinitions().First(Function(d) d.Id = definitionId)
				Return New LifeCycleDefinition(definition.DispName)
			End Get
		End Property

		Public ReadOnly Property EntityLifeCycleState As LifeCycleState
			Get
				If If(_file.FileLfCyc?.LfCycDefId, 0) <= 0 Then Return Nothing
				Return New LifeCycleState(_file.FileLfCyc.LfCycStateName)
			End Get
		End Property

		''' <summary>True when no later version of the file exists.</summary>
		Public ReadOnly Property LatestIteration As Boolean
			Get
				Return Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(_file.MasterId).Id = _file.Id
			End Get
		End Property

		''' <summary>The vault path of the file (its folder read from the server), e.g. $/Designs/Part.ipt.</summary>
		Public ReadOnly Property FullPath As String
			Get
				Return Connection.WebServiceManager.DocumentService.GetFolderById(_file.FolderId).FullName & "/" & _file.Name
			End Get
		End Property

		Public Shared Widening Operator CType(fileIteration As FileIteration) As ACW.File
			Return fileIteration?._file
		End Operator

		Public Overrides Function ToString() As String
			Return _file.Name
		End Function

	End Class

	''' <summary>A folder of the vault.</summary>
	Public Class Folder
		Implements IEntity

		Private ReadOnly _folder As ACW.Folder

		Public Sub New(connection As Connection, folder As ACW.Folder)
			If folder Is Nothing Then Throw New ArgumentNullException(NameOf(folder))
			Me.Connection = connection
			_folder = folder
		End Sub

		Friend ReadOnly Property Connection As Connection

		Public ReadOnly Property EntityClass As EntityClass Implements IEntity.EntityClass
			Get
				Return EntityClass.Folder
			End Get
		End Property

		Public ReadOnly Property Id As Long
			Get
				Return _folder.Id
			End Get
		End Property

		Public ReadOnly Property EntityIterationId As Long Implements IEntity.EntityIterationId
			Get
				Return _folder.Id
			End Get
		End Property

		Public ReadOnly Property EntityMasterId As Long Implements IEntity.EntityMasterId
			Get
				Return _folder.Id
			End Get
		End Property

		Public ReadOnly Property EntityName As String Implements IEntity.EntityName
			Get
				Return _folder.Name
			End Get
		End Property

		Public ReadOnly Property EntityId As Long Implements IEntity.EntityId
			Get
				Return _folder.Id
			End Get
		End Property

		Public ReadOnly Property Name As String
			Get
				Return _folder.Name
			End Get
		End Property

		Public ReadOnly Property FullName As String
			Get
				Return _folder.FullName
			End Get
		End Property

		Public ReadOnly Property ParentId As Long
			Get
				Return _folder.ParId
			End Get
		End Property

		Public ReadOnly Property IsLibraryFolder As Boolean
			Get
				Return _folder.IsLib
			End Get
		End Property

		Public ReadOnly Property IsVaultRoot As Boolean
			Get
				Return _folder.ParId = -1
			End Get
		End Property

		Public ReadOnly Property Locked As Boolean
			Get
				Return _folder.Locked
			End Get
		End Property

		Public ReadOnly Property Category As EntityCategory
			Get
				Return New EntityCategory(_folder.Cat)
			End Get
		End Property

		Public Shared Widening Operator CType(folder As Folder) As ACW.Folder
			Return folder?._folder
		End Operator

		Public Overrides Function ToString() As String
			Return _folder.FullName
		End Function

	End Class

	''' <summary>One iteration of an item revision.</summary>
	Public Class ItemRevision
		Implements IEntity

		Private ReadOnly _item As ACW.Item

		Public Sub New(connection As Connection, item As ACW.Item)
			If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))
			Me.Connection = connection
			_item = item
		End Sub

		Friend ReadOnly Property Connection As Connection

		Public ReadOnly Property EntityClass As EntityClass Implements IEntity.EntityClass
			Get
				Return EntityClass.Item
			End Get
		End Property

		Public ReadOnly Property EntityIterationId As Long Implements IEntity.EntityIterationId
			Get
				Return _item.Id
			End Get
		End Property

		Public ReadOnly Property EntityMasterId As Long Implements IEntity.EntityMasterId
			Get
				Return _item.MasterId
			End Get
		End Property

		Public ReadOnly Property EntityName As String Implements IEntity.EntityName
			Get
				Return _item.ItemNum
			End Get
		End Property

		Public ReadOnly Property EntityId As Long Implements IEntity.EntityId
			Get
				Return _item.Id
			End Get
		End Property

		Public ReadOnly Property ItemNumber As String
			Get
				Return _item.ItemNum
			End Get
		End Property

		Public ReadOnly Property RevisionId As Long
			Get
				Return _item.RevId
			End Get
		End Property

		Public ReadOnly Property Revision As String
			Get
				Return _item.RevNum
			End Get
		End Property

		''' <summary>True when no later iteration of the item exists.</summary>
		Public ReadOnly Property LatestIteration As Boolean
			Get
				Return Connection.WebServiceManager.ItemService.GetLatestItemByItemMasterId(_item.MasterId).Id = _item.Id
			End Get
		End Property

		Public ReadOnly Property Locked As Boolean
			Get
				Return _item.Locked
			End Get
		End Property

		Public ReadOnly Property Category As EntityCategory
			Get
				Return New EntityCategory(New ACW.CatInfo With {.CatId = _item.CatId, .CatName = _item.CatName})
			End Get
		End Property

		Public Shared Widening Operator CType(itemRevision As ItemRevision) As ACW.Item
			Return itemRevision?._item
		End Operator

		Public Overrides Function ToString() As String
			Return _item.ItemNum
		End Function

	End Class

	''' <summary>A change order.</summary>
	Public Class ChangeOrder
		Implements IEntity

		Private ReadOnly _changeOrder As ACW.ChangeOrder

		Public Sub New(connection As Connection, changeOrder As ACW.ChangeOrder)
			If changeOrder Is Nothing Then Throw New ArgumentNullException(NameOf(changeOrder))
			Me.Connection = connection
			_changeOrder = changeOrder
		End Sub

		Friend ReadOnly Property Connection As Connection

		Public ReadOnly Property EntityClass As EntityClass Implements IEntity.EntityClass
			Get
				Return EntityClass.ChangeOrder
			End Get
		End Property

		Public ReadOnly Property EntityIterationId As Long Implements IEntity.EntityIterationId
			Get
				Return _changeOrder.Id
			End Get
		End Property

		Public ReadOnly Property EntityMasterId As Long Implements IEntity.EntityMasterId
			Get
				Return _changeOrder.Id
			End Get
		End Property

		Public ReadOnly Property EntityName As String Implements IEntity.EntityName
			Get
				Return _changeOrder.Num
			End Get
		End Property

		Public ReadOnly Property EntityId As Long Implements IEntity.EntityId
			Get
				Return _changeOrder.Id
			End Get
		End Property

		Public ReadOnly Property Number As String
			Get
				Return _changeOrder.Num
			End Get
		End Property

		Public ReadOnly Property Title As String
			Get
				Return _changeOrder.Title
			End Get
		End Property

		Public ReadOnly Property Description As String
			Get
				Return _changeOrder.Descr
			End Get
		End Property

		Public ReadOnly Property ApprovalDeadline As DateTime
			Get
				Return _changeOrder.Deadline
			End Get
		End Property

		''' <summary>Change orders carry no category on the server: an unnamed category with id -1.</summary>
		Public ReadOnly Property Category As EntityCategory
			Get
				Return New EntityCategory(Nothing)
			End Get
		End Property

		Public Shared Widening Operator CType(changeOrder As ChangeOrder) As ACW.ChangeOrder
			Return changeOrder?._changeOrder
		End Operator

		Public Overrides Function ToString() As String
			Return _changeOrder.Num
		End Function

	End Class

	''' <summary>A custom object.</summary>
	Public Class CustomObject
		Implements IEntity

		Private ReadOnly _customEntity As ACW.CustEnt

		Private ReadOnly _definition As Lazy(Of ACW.CustEntDef)

		Public Sub New(connection As Connection, customEntity As ACW.CustEnt)
			If customEntity Is Nothing Then Throw New ArgumentNullException(NameOf(customEntity))
			Me.Connection = connection
			_customEntity = customEntity
			_definition = New Lazy(Of ACW.CustEntDef)(Function() connection.WebServiceManager.CustomEntityService.GetAllCustomEntityDefinitions().First(Function(d) d.Id = customEntity.CustEntDefId))
		End Sub

		Friend ReadOnly Property Connection As Connection

		''' <summary>CUSTENT, named after the object's definition.</summary>
		Public ReadOnly Property EntityClass As EntityClass Implements IEntity.EntityClass
			Get
				Return New EntityClass("CUSTENT", Definition.Name)
			End Get
		End Property

		''' <summary>The custom object definition the object is of, read from the server once.</summary>
		Public ReadOnly Property Definition As ACW.CustEntDef
			Get
				Return _definition.Value
			End Get
		End Property

		Public ReadOnly Property EntityIterationId As Long Implements IEntity.EntityIterationId
			Get
				Return _customEntity.Id
			End Get
		End Property

		Public ReadOnly Property EntityMasterId As Long Implements IEntity.EntityMasterId
			Get
				Return _customEntity.Id
			End Get
		End Property

		Public ReadOnly Property EntityName As String Implements IEntity.EntityName
			Get
				Return _customEntity.Name
			End Get
		End Property

		Public ReadOnly Property EntityId As Long Implements IEntity.EntityId
			Get
				Return _customEntity.Id
			End Get
		End Property

		Public ReadOnly Property Category As EntityCategory
			Get
				Return New EntityCategory(_customEntity.Cat)
			End Get
		End Property

		Public Shared Widening Operator CType(customObject As CustomObject) As ACW.CustEnt
			Return customObject?._customEntity
		End Operator

		Public Overrides Function ToString() As String
			Return _customEntity.Name
		End Function

	End Class

End Namespace
