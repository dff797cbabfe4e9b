' Stand-in for the explorer's extension interface: what an explorer extension offers and the objects the explorer hands it.
Imports System.Drawing
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

Namespace Autodesk.Connectivity.Explorer.Extensibility

	''' <summary>
	''' An explorer extension. The explorer calls OnStartup once, OnLogOn after each log-on (OnLogOff before
	''' each log-off), reads CommandSites, DetailTabs and HiddenCommands to build its menus and tabs, and
	''' OnShutdown at the end. A command runs through CommandItem.OnExecute, a tab through DetailPaneTab.OnSelectionChanged.
	''' </summary>
	Public Interface IExplorerExtension
		Sub OnStartup(application As IApplication)
		Sub OnLogOn(application As IApplication)
		Sub OnLogOff(application As IApplication)
		Sub OnShutdown(application As IApplication)
		Function CommandSites() As IEnumerable(Of CommandSite)
		Function DetailTabs() As IEnumerable(Of DetailPaneTab)
		Function HiddenCommands() As IEnumerable(Of String)
	End Interface

	''' <summary>The explorer as an extension sees it.</summary>
	Public Interface IApplication
		''' <summary>The connection of the user logged on; Nothing before log-on.</summary>
		ReadOnly Property Connection As Connection
		ReadOnly Property Icon As Icon
		''' <summary>The ids of the explorer's own commands (those an extension may hide).</summary>
		ReadOnly Property CommandIds As IEnumerable(Of String)
	End Interface

	''' <summary>The kind of a selected object: a file, folder, item, change order, or custom objects of one definition.</summary>
	Public Class SelectionTypeId

		''' <summary>The selection type of the custom objects of a definition (by its name).</summary>
		Public Sub New(customEntityDefinitionName As String)
			Me.New("CUSTENT", customEntityDefinitionName)
		End Sub

		Private Sub New(entityClassId As String, name As String)
			Me.EntityClassId = entityClassId
			Me.Name = name
		End Sub

		Public Shared ReadOnly Property File As New SelectionTypeId("FILE", "File")
		Public Shared ReadOnly Property Folder As New SelectionTypeId("FLDR", "Folder")
		Public Shared ReadOnly Property Item As New SelectionTypeId("ITEM", "Item")
		Public Shared ReadOnly Property ChangeOrder As New SelectionTypeId("CO", "ChangeOrder")

		''' <summary>The server's class id: FILE, FLDR, ITEM, CO or CUSTENT.</summary>
		Public ReadOnly Property EntityClassId As String
		Public ReadOnly Property Name As String

		Public Overrides Function Equals(obj As Object) As Boolean
			Dim other = TryCast(obj, SelectionTypeId)
			Return other IsNot Nothing AndAlso other.EntityClassId = EntityClassId AndAlso String.Equals(other.Name, Name, StringComparison.OrdinalIgnoreCase)
		End Function

		Public Overrides Function GetHashCode() As Integer
			Return (EntityClassId & "|" & Name.ToUpperInvariant()).GetHashCode()
		End Function

		Public Shared Operator =(a As SelectionTypeId, b As SelectionTypeId) As Boolean
			Return Object.Equals(a, b)
		End Operator

		Public Shared Operator <>(a As SelectionTypeId, b As SelectionTypeId) As Boolean
			Return Not Object.Equals(a, b)
		End Operator

		Public Overrides Function ToString() As String
			Return Name
		End Function

	End Class

	''' <summary>One selected object: its id (a file's master id, an item's iteration id, a folder's id ...), label and kind.</summary>
	Public Class Selection

		Public Sub New(id As Long, label As String, typeId As SelectionTypeId)
			Me.Id = id
			Me.Label = label
			Me.TypeId = typeId
		End Sub

		Public ReadOnly Property Id As Long
		Public ReadOnly Property Label As String
		Public ReadOnly Property TypeId As SelectionTypeId
	End Class

	''' <summary>Where the explorer goes after a command: the object of the kind at the path or number.</summary>
	Public Class LocationContext

		Public Sub New(typeId As SelectionTypeId, path As String)
			Me.TypeId = typeId
			Me.Path = path
		End Sub

		Public ReadOnly Property TypeId As SelectionTypeId
		Public ReadOnly Property Path As String
	End Class

	''' <summary>How a command shows on a toolbar.</summary>
	Public Enum PaintStyle
		Text = 0
		Glyph = 1
	End Enum

	''' <summary>Whether a location is one of the explorer's own, or the context menu (bar) of the custom objects of a definition.</summary>
	Public Enum CommandSiteLocationType
		Predefined = 0
		ExtensionType = 1
		ContextMenuBar = 2
	End Enum

	''' <summary>A place for commands: one of the explorer's menus, or the context menu of custom objects of a definition.</summary>
	Public Class CommandSiteLocation

		Public Sub New(id As String, locationType As CommandSiteLocationType)
			Me.Id = id
			Me.LocationType = locationType
		End Sub

		Public Shared ReadOnly Property ToolsMenu As New CommandSiteLocation("ToolsMenu", CommandSiteLocationType.Predefined)
		Public Shared ReadOnly Property FileContextMenu As New CommandSiteLocation("FileContextMenu", CommandSiteLocationType.Predefined)
		Public Shared ReadOnly Property FolderContextMenu As New CommandSiteLocation("FolderContextMenu", CommandSiteLocationType.Predefined)
		Public Shared ReadOnly Property ItemContextMenu As New CommandSiteLocation("ItemContextMenu", CommandSiteLocationType.Predefined)
		Public Shared ReadOnly Property ChangeOrderContextMenu As New CommandSiteLocation("ChangeOrderContextMenu", CommandSiteLocationType.Predefined)

		Public ReadOnly Property Id As String
		Public ReadOnly Property LocationType As CommandSiteLocationType

		Public Overrides Function ToString() As String
			Return Id
		End Function

	End Class

	''' <summary>What the explorer tells a command: the selection, and where to go and whether to refresh afterwards.</summary>
	Public Class CommandContext

		Public Sub New(currentSelectionSet As IEnumerable(Of Selection))
			Me.CurrentSelectionSet = If(currentSelectionSet, Enumerable.Empty(Of Selection)()).ToArray()
		End Sub

		Public ReadOnly Property CurrentSelectionSet As IEnumerable(Of Selection)
		''' <summary>Set by the command: where the explorer goes next.</summary>
		Public Property GoToLocation As LocationContext
		''' <summary>Set by the command: the explorer reloads its views.</summary>
		Public Property ForceRefresh As Boolean
	End Class

	Public Class CommandItemEventArgs
		Inherits EventArgs

		Public Sub New(context As CommandContext)
			Me.Context = context
		End Sub

		Public ReadOnly Property Context As CommandContext
	End Class

	''' <summary>A command of an extension: the explorer shows it and calls OnExecute when the user runs it.</summary>
	Public Class CommandItem

		Public Sub New(id As String, label As String)
			Me.Id = id
			Me.Label = label
		End Sub

		Public ReadOnly Property Id As String
		Public Property Label As String
		Public Property Image As Image
		Public Property ToolbarPaintStyle As PaintStyle
		Public Property MultiSelectEnabled As Boolean
		''' <summary>The kinds of selection the command is offered for; Nothing: all.</summary>
		Public Property NavigationTypes As SelectionTypeId()

		Public Event Execute As EventHandler(Of CommandItemEventArgs)

		''' <summary>Called by the explorer: raises Execute with the context.</summary>
		Public Sub OnExecute(context As CommandContext)
			RaiseEvent Execute(Me, New CommandItemEventArgs(context))
		End Sub

		Public Overrides Function ToString() As String
			Return Id
		End Function

	End Class

	''' <summary>A menu (or pull-down) of commands at a location.</summary>
	Public Class CommandSite

		Private ReadOnly _commands As New List(Of CommandItem)

		Public Sub New(id As String, label As String)
			Me.Id = id
			Me.Label = label
		End Sub

		Public ReadOnly Property Id As String
		Public Property Label As String
		Public Property Location As CommandSiteLocation
		Public Property DeployAsPulldownMenu As Boolean

		Public ReadOnly Property Commands As IEnumerable(Of CommandItem)
			Get
				Return _commands.ToArray()
			End Get
		End Property

		Public Sub AddCommand(command As CommandItem)
			_commands.Add(command)
		End Sub

	End Class

	''' <summary>What the explorer tells a detail tab: the object selected and the tab's control (made from the tab's control type).</summary>
	Public Class SelectionContext

		Public Sub New(selectedObject As Selection, userControl As System.Windows.Forms.Control)
			Me.SelectedObject = selectedObject
			Me.UserControl = userControl
		End Sub

		Public ReadOnly Property SelectedObject As Selection
		Public ReadOnly Property UserControl As System.Windows.Forms.Control
	End Class

	Public Class SelectionChangedEventArgs
		Inherits EventArgs

		Public Sub New(context As SelectionContext)
			Me.Context = context
		End Sub

		Public ReadOnly Property Context As SelectionContext
	End Class

	''' <summary>A tab of the explorer's detail pane for a kind of selection, showing a control of ControlType.</summary>
	Public Class DetailPaneTab

		Public Sub New(id As String, label As String, selectionType As SelectionTypeId, controlType As Type)
			Me.Id = id
			Me.Label = label
			Me.SelectionType = selectionType
			Me.ControlType = controlType
		End Sub

		Public ReadOnly Property Id As String
		Public ReadOnly Property Label As String
		Public ReadOnly Property SelectionType As SelectionTypeId
		Public ReadOnly Property ControlType As Type

		Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

		''' <summary>Called by the explorer when the selection changes while the tab shows: raises SelectionChanged.</summary>
		Public Sub OnSelectionChanged(context As SelectionContext)
			RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(context))
		End Sub

		Public Overrides Function ToString() As String
			Return Id
		End Function

	End Class

End Namespace
