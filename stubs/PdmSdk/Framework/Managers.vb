' Stand-in for the PDM system's client SDK: the folder, item, change order, custom object, category and persistable id managers.
Imports System.Drawing
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports ACW = Autodesk.Connectivity.WebServices

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

	''' <summary>Folders of the vault, through the document service.</summary>
	Public Class FolderManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>The root folder "$".</summary>
		Public ReadOnly Property RootFolder As Folder
			Get
				Return New Folder(_connection, _connection.WebServiceManager.DocumentService.GetFolderRoot())
			End Get
		End Property

		Public Function GetFoldersByIds(folderIds As IEnumerable(Of Long)) As Dictionary(Of Long, Folder)
			Dim ids = folderIds.Distinct().ToArray()
			If Not ids.Any() Then Return New Dictionary(Of Long, Folder)
			Return _connection.WebServiceManager.DocumentService.GetFoldersByIds(ids).ToDictionary(Function(f) f.Id, Function(f) New Folder(_connection, f))
		End Function

		''' <summary>The folders below a folder: its children, or with recurse all folders below it.</summary>
		Public Function GetChildFolders(parentFolder As Folder, recurse As Boolean, includeHidden As Boolean) As IEnumerable(Of Folder)
			Return _connection.WebServiceManager.DocumentService.GetFoldersByParentId(parentFolder.Id, recurse).Select(Function(f) New Folder(_connection, f)).ToArray()
		End Function

		''' <summary>Adds a folder below a folder, in the category when one is given.</summary>
		Public Function CreateFolder(parentFolder As Folder, folderName As String, isLibrary As Boolean, category As EntityCategory) As Folder
			_connection.RequireWritable()
			Dim folder = If(category Is Nothing,
				_connection.WebServiceManager.DocumentService.AddFolder(folderName, parentFolder.Id, isLibrary),
				_connection.WebServiceManager.DocumentServiceExtensions.AddFolderWithCategory(folderName, parentFolder.Id, isLibrary, category.ID))
			Return New Folder(_connection, folder)
		End Function

	End Class

	Public Class ItemManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>The item iterations of the ids, by id.</summary>
		Public Function GetItemsByIterationId(itemIterationIds As IEnumerable(Of Long)) As Dictionary(Of Long, ItemRevision)
			Dim ids = itemIterationIds.Distinct().ToArray()
			If Not ids.Any() Then Return New Dictionary(Of Long, ItemRevision)
			Return _connection.WebServiceManager.ItemService.GetItemsByIds(ids).ToDictionary(Function(i) i.Id, Function(i) New ItemRevision(_connection, i))
		End Function

	End Class

	Public Class ChangeOrderManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		Public Function GetChangeOrdersByIds(changeOrderIds As IEnumerable(Of Long)) As Dictionary(Of Long, ChangeOrder)
			Dim ids = changeOrderIds.Distinct().ToArray()
			If Not ids.Any() Then Return New Dictionary(Of Long, ChangeOrder)
			Return _connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(ids).ToDictionary(Function(c) c.Id, Function(c) New ChangeOrder(_connection, c))
		End Function

	End Class

	Public Class CustomObjectManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		Public Function GetCustomObjectsByIds(customObjectIds As IEnumerable(Of Long)) As Dictionary(Of Long, CustomObject)
			Dim ids = customObjectIds.Distinct().ToArray()
			If Not ids.Any() Then Return New Dictionary(Of Long, CustomObject)
			Return _connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(ids).ToDictionary(Function(c) c.Id, Function(c) New CustomObject(_connection, c))
		End Function

	End Class

	Public Class CategoryManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>
		''' The category of the id, read from the category service; its colour follows from its name. It is a
		''' default category when new entities of one of its classes get it (the first category of the class).
		''' </summary>
		Public Function FindCategory(categoryId As Long) As EntityCategory
			Dim service = _connection.WebServiceManager.CategoryService
			Dim category = service.GetCategoryById(categoryId)
			Dim isDefault = category.EntClassIdArray.Any(Function(c) service.GetCategoriesByEntityClassId(c, True).First().Id = category.Id)
			Return New EntityCategory(category.Id, ImageInfo.ColorOf(category.Name), category.Name, category.SysName, "", category.EntClassIdArray, isDefault, True)
		End Function

		''' <summary>The glyph of a category: a square in its colour.</summary>
		Public Function GetCategoryGlyph(category As EntityCategory) As ImageInfo
			Dim color = category.Color
			Return New ImageInfo(Function() ImageInfo.Swatch(CInt(ShellIconSize.Small), color))
		End Function

	End Class

	Public Class PersistableIdManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>Ids that name the entities across sessions (of the entity, not the iteration, when latest).</summary>
		Public Function GetPersistableIds(entities As IEnumerable(Of IEntity), latest As Boolean) As Dictionary(Of IEntity, String)
			Dim result As New Dictionary(Of IEntity, String)
			For Each group In entities.GroupBy(Function(e) e.EntityClass.ServerId)
				Dim members = group.ToArray()
				Dim ids = _connection.WebServiceManager.KnowledgeVaultService.GetPersistentIds(group.Key, members.Select(Function(e) e.EntityIterationId).ToArray(),
					If(latest, ACW.EntPersistOpt.Latest, ACW.EntPersistOpt.Iteration))
				For i = 0 To members.Length - 1
					result(members(i)) = ids(i)
				Next
			Next
			Return result
		End Function

	End Class

End Namespace
