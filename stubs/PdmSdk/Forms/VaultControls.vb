' Stand-in for the PDM system's client SDK: the vault browser and vault tree controls (plain Windows Forms controls holding what they are given).
Imports System.Windows.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Models
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls

	''' <summary>A grid of vault entities: the configuration, options and navigation model given to it.</summary>
	Public Class VaultBrowserControl
		Inherits UserControl

		''' <summary>What the browser shows: its columns and sort order, and the property extension providers.</summary>
		Public Class Configuration

			Public Sub New(connection As Connection, id As String, propertyDefinitions As PropertyDefinitionDictionary)
				Me.Connection = connection
				Me.Id = id
				Me.PropertyDefinitions = propertyDefinitions
			End Sub

			Friend ReadOnly Property Connection As Connection
			Friend ReadOnly Property Id As String
			Friend ReadOnly Property PropertyDefinitions As PropertyDefinitionDictionary
			Friend ReadOnly Property PropertyExtensionProviders As New List(Of IPropertyExtensionProvider)
			Friend ReadOnly Property InitialColumns As New List(Of String)
			Friend ReadOnly Property InitialSortCriteria As New List(Of (SystemName As String, Ascending As Boolean))

			Public Sub AddPropertyExtensionProvider(provider As IPropertyExtensionProvider)
				PropertyExtensionProviders.Add(provider)
			End Sub

			Public Sub AddInitialColumn(systemName As String)
				InitialColumns.Add(systemName)
			End Sub

			Public Sub AddInitialSortCriteria(systemName As String, ascending As Boolean)
				InitialSortCriteria.Add((systemName, ascending))
			End Sub
		End Class

		Public Class BehaviorOptions

			Public Enum ViewStyle
				Details = 0
				Full = 1
				Grid = 2
				SingleTree = 3
				Table = 4
			End Enum

			Public Property View As ViewStyle
			Public Property MultiSelect As Boolean
			Public Property EmptyGridMessage As String
			Public Property LoadingMessage As String
		End Class

		Public Class CustomizationOptions
			Private ReadOnly _hotCellHandlers As New Dictionary(Of String, Object)

			Public Property GetRowStyleHandler As Action(Of Style, IEntity)
			Public Property GetCellStyleHandler As Action(Of Style, IEntity, PropertyDefinition, Object)
			Public Property GetCustomTooltipHandler As Func(Of IEntity, PropertyDefinition, Object, String, String)

			''' <summary>Registers the handler of the cells of a property (by system name).</summary>
			Public Sub RegisterHotCellHandler(systemName As String, handler As Object)
				_hotCellHandlers(systemName) = handler
			End Sub
		End Class

		Public Class DragDropOptions
			Public Property DragSource As Func(Of IEntity, PropertyDefinition, Object, DragDropSourceArgs)
		End Class

		Public ReadOnly Property OptionsBehavior As New BehaviorOptions
		Public ReadOnly Property OptionsCustomizations As New CustomizationOptions
		Public ReadOnly Property OptionsDragDrop As New DragDropOptions

		''' <summary>Raised before a context menu shows; handlers add its entries.</summary>
		Public Event GetContextMenu As EventHandler(Of GetContextMenuArgs)

		''' <summary>Raised when the user double-clicks an entity.</summary>
		Public Event EntityDoubleClick As EventHandler(Of EntityEventArgs)

		Friend Property DataConfiguration As Configuration
		Friend Property DataModel As ViewVaultNavigationModel

		''' <summary>Shows the model's content as the configuration says.</summary>
		Public Sub SetDataSource(configuration As Configuration, navigationModel As ViewVaultNavigationModel)
			DataConfiguration = configuration
			DataModel = navigationModel
		End Sub

		''' <summary>Keeps the columns, sizes and sort order the user chose (nothing to keep without a user).</summary>
		Public Sub SaveViewState()
		End Sub

	End Class

	''' <summary>A tree of vault entities: the configuration, options and tree model given to it.</summary>
	Public Class VaultTreeControl
		Inherits UserControl

		''' <summary>What the tree shows: its columns and sort order, and the property extension providers.</summary>
		Public Class Configuration

			Public Sub New(connection As Connection, id As String, propertyDefinitions As PropertyDefinitionDictionary)
				Me.Connection = connection
				Me.Id = id
				Me.PropertyDefinitions = propertyDefinitions
			End Sub

			Friend ReadOnly Property Connection As Connection
			Friend ReadOnly Property Id As String
			Friend ReadOnly Property PropertyDefinitions As PropertyDefinitionDictionary
			Friend ReadOnly Property PropertyExtensionProviders As New List(Of IPropertyExtensionProvider)
			Friend ReadOnly Property InitialColumns As New List(Of String)
			Friend ReadOnly Property InitialSortCriteria As New List(Of (SystemName As String, Ascending As Boolean))

			Public Sub AddPropertyExtensionProvider(provider As IPropertyExtensionProvider)
				PropertyExtensionProviders.Add(provider)
			End Sub

			Public Sub AddInitialColumn(systemName As String)
				InitialColumns.Add(systemName)
			End Sub

			Public Sub AddInitialSortCriteria(systemName As String, ascending As Boolean)
				InitialSortCriteria.Add((systemName, ascending))
			End Sub
		End Class

		Public Class BehaviorOptions
			Public Property InitialLevelsToExpand As Integer
			Public Property MultiSelect As Boolean
			Public Property IsDragSource As Boolean
		End Class

		Public Class CustomizationOptions
			Public Property CustomizeClipboardDataHandler As Func(Of Object, IEnumerable(Of IEntity), Boolean)
		End Class

		Public ReadOnly Property OptionsBehavior As New BehaviorOptions
		Public ReadOnly Property OptionsCustomizations As New CustomizationOptions

		''' <summary>The entities of the selected nodes.</summary>
		Public Property SelectedEntities As IEnumerable(Of IEntity) = {}

		Friend Property DataConfiguration As Configuration
		Friend Property DataModel As IVaultTreeModel

		''' <summary>Shows the model's nodes as the configuration says (loading the top nodes when asked).</summary>
		Public Sub SetDataSource(configuration As Configuration, model As IVaultTreeModel, loadRoot As Boolean)
			DataConfiguration = configuration
			DataModel = model
		End Sub

	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Interfaces

	''' <summary>
	''' Adds properties computed by an extension to a vault control: their definitions, and their values for
	''' the entities shown (before and after the control reads the other values).
	''' </summary>
	Public Interface IPropertyExtensionProvider
		ReadOnly Property SupportedEntityClasses As String()
		Sub DecoratePropertyDefinitions(connection As Connection, existingPropertyDefinitions As PropertyDefinitionDictionary)
		Function GetCustomPropertyDefinitions(connection As Connection, existingPropertyDefinitions As PropertyDefinitionDictionary) As IEnumerable(Of PropertyDefinition)
		Sub PreGetPropertyValues(connection As Connection, entities As IEnumerable(Of IEntity), propertyDefinitions As PropertyDefinitionDictionary, resultValues As PropertyValues, settings As PropertyValueSettings)
		Sub PostGetPropertyValues(connection As Connection, entities As IEnumerable(Of IEntity), propertyDefinitions As PropertyDefinitionDictionary, resultValues As PropertyValues, settings As PropertyValueSettings)
	End Interface

End Namespace
