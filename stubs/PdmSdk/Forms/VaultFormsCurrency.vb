' Stand-in for the PDM system's client SDK: what the vault controls hand their users (menus, styles, drag sources, tree models and events).
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces
Imports MenuItem = Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency

	''' <summary>The context menu a control is about to show; handlers of its GetContextMenu event add entries.</summary>
	Public Class GetContextMenuArgs
		Inherits EventArgs

		''' <summary>The entries added, in order; beginGroup starts a new group before the entry.</summary>
		Friend ReadOnly Menus As New List(Of (Item As MenuItem, BeginGroup As Boolean))

		Public Sub AddMenu(item As MenuItem, Optional beginGroup As Boolean = False)
			Menus.Add((item, beginGroup))
		End Sub
	End Class

	''' <summary>An event about one entity.</summary>
	Public Class EntityEventArgs
		Inherits EventArgs

		Public Sub New(entity As IEntity)
			Me.Entity = entity
		End Sub

		Public ReadOnly Property Entity As IEntity
	End Class

	''' <summary>How a row or cell is drawn; style handlers change it.</summary>
	Public Class Style
		Public Property BackColor As Color
	End Class

	''' <summary>What a drag from a control carries and allows.</summary>
	Public Class DragDropSourceArgs

		Public Sub New(data As IDataObject, effects As DragDropEffects)
			Me.Data = data
			Me.Effects = effects
		End Sub

		Public ReadOnly Property Data As IDataObject
		Public ReadOnly Property Effects As DragDropEffects
	End Class

	Public Class TreeRelationshipEventArgs
		Inherits EventArgs
	End Class

	Public Class EntitiesEventArgs
		Inherits EventArgs
	End Class

	Public Class TreeNodeEntityReplacementEventArgs
		Inherits EventArgs
	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces

	''' <summary>A node of a vault tree: its entity and the node it hangs under (Nothing at the top).</summary>
	Public Interface IVaultTreeNodeData
		ReadOnly Property ParentNodeData As IVaultTreeNodeData
		ReadOnly Property Entity As IEntity
	End Interface

	''' <summary>Tells the tree the children of a node (the top nodes for Nothing).</summary>
	Public Interface IVaultTreeNodeRelationshipReporter
		Function GetChildren(parent As IVaultTreeNodeData) As IEnumerable(Of IVaultTreeNodeData)
	End Interface

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms

	''' <summary>The data behind a vault tree control.</summary>
	Public Interface IVaultTreeModel
		Event RootContentLoading As EventHandler
		Event RootContentLoaded As EventHandler
		Event NodesAdded As EventHandler(Of Currency.TreeRelationshipEventArgs)
		Event EntitiesUpdated As EventHandler(Of Currency.EntitiesEventArgs)
		Event EntitiesRemoved As EventHandler(Of Currency.EntitiesEventArgs)
		Event NodesEntityReplaced As EventHandler(Of Currency.TreeNodeEntityReplacementEventArgs)
		Event BeginUpdates As EventHandler
		Event EndUpdates As EventHandler
		Function CanExpand(nodeData As IVaultTreeNodeData) As Boolean?
		Function GetChildrenAsync(parent As IVaultTreeNodeData, depth As Integer, ct As Threading.CancellationToken) As Task(Of IVaultTreeNodeRelationshipReporter)
	End Interface

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Models

	''' <summary>The entities a vault browser shows and those selected in it.</summary>
	Public Class ViewVaultNavigationModel

		Private ReadOnly _content As New List(Of IEntity)
		Private _selected As IEntity() = {}

		Public Sub New(content As IEnumerable(Of IEntity))
			If content IsNot Nothing Then _content.AddRange(content)
		End Sub

		Public Event ContentLoaded As EventHandler
		Public Event ContentAdded As EventHandler
		Public Event ContentRemoved As EventHandler
		Public Event SelectedContentChanged As EventHandler

		''' <summary>True between SetContentLoading and the next change of the content.</summary>
		Friend ReadOnly Property IsLoading As Boolean

		Public ReadOnly Property Content As IEnumerable(Of IEntity)
			Get
				Return _content.ToArray()
			End Get
		End Property

		''' <summary>The selected entities (a subset of the content).</summary>
		Public Property SelectedContent As IEnumerable(Of IEntity)
			Get
				Return _selected
			End Get
			Set(value As IEnumerable(Of IEntity))
				_selected = If(value, {}).Where(Function(e) _content.Contains(e)).ToArray()
				RaiseEvent SelectedContentChanged(Me, EventArgs.Empty)
			End Set
		End Property

		Public Sub SetContentLoading()
			_IsLoading = True
		End Sub

		Public Sub SetContent(entities As IEnumerable(Of IEntity))
			_content.Clear()
			_content.AddRange(entities)
			_selected = {}
			_IsLoading = False
			RaiseEvent ContentLoaded(Me, EventArgs.Empty)
		End Sub

		Public Sub AddContent(entities As IEnumerable(Of IEntity))
			_content.AddRange(entities)
			_IsLoading = False
			RaiseEvent ContentAdded(Me, EventArgs.Empty)
		End Sub

		Public Sub RemoveContent(entities As IEnumerable(Of IEntity))
			Dim removed = entities.ToArray()
			_content.RemoveAll(Function(e) removed.Contains(e))
			_selected = _selected.Where(Function(e) Not removed.Contains(e)).ToArray()
			_IsLoading = False
			RaiseEvent ContentRemoved(Me, EventArgs.Empty)
		End Sub

	End Class

End Namespace
