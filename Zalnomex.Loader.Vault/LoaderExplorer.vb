Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Extension.Services

Namespace Zalnomex.Loader.Vault
	''' <summary>
	''' The explorer extension the explorer loads. It creates the extensions' explorer entries and
	''' hands them itself; their command sets add their commands, sites, tabs and hidden commands
	''' here and handle its events. The explorer's calls are handed on as these events.
	''' </summary>
	Public Class LoaderExplorer
		Implements IExplorerExtension

		Private ReadOnly _commandSites As New List(Of CommandSite)
		Private ReadOnly _detailTabs As New List(Of DetailPaneTab)
		Private ReadOnly _hiddenCommands As New List(Of String)

		Public Event OnStartUp(ByRef loader As LoaderExplorer)
		Public Event OnShutdown(ByRef loader As LoaderExplorer)
		Public Event OnLogOn()

		Public Sub New()
			ExtensionService = New ExtensionService()
			For Each entry In Functions.CreateEntries(Of VaultExplorer)()
				DirectCast(entry, Entry).Load(Me)
				Entries.Add(entry)
			Next
		End Sub

		Public ReadOnly Property Entries As New List(Of VaultExplorer)

		''' <summary>The explorer, as it was handed at start-up and log-on.</summary>
		Public Property Application As IApplication

		Public Property ExtensionService As ExtensionService

		''' <summary>Adds the command to the menu of each location.</summary>
		Public Sub AddButton(commandItem As CommandItem, locations As IEnumerable(Of CommandSiteLocation), entry As Object)
			For Each location In locations
				Dim site = _commandSites.FirstOrDefault(Function(x) x.Id = location.Id)
				If site Is Nothing Then
					site = New CommandSite(location.Id, location.Id) With {.Location = location}
					_commandSites.Add(site)
				End If
				site.AddCommand(commandItem)
			Next
		End Sub

		Public Sub AddSite(site As CommandSite, entry As Object)
			_commandSites.Add(site)
		End Sub

		Public Sub AddTab(tab As DetailPaneTab, entry As Object)
			_detailTabs.Add(tab)
		End Sub

		''' <summary>Hides the explorer's command of that name.</summary>
		Public Sub AddHiddenCommand(commandName As String, entry As Object)
			_hiddenCommands.Add(commandName)
		End Sub

		Private Sub Startup(application As IApplication) Implements IExplorerExtension.OnStartup
			Me.Application = application
			RaiseEvent OnStartUp(Me)
		End Sub

		Private Sub LogOn(application As IApplication) Implements IExplorerExtension.OnLogOn
			Me.Application = application
			RaiseEvent OnLogOn()
		End Sub

		''' <summary>The command sets learn of a log-off from the connection events of their vault service.</summary>
		Private Sub LogOff(application As IApplication) Implements IExplorerExtension.OnLogOff
		End Sub

		Private Sub Shutdown(application As IApplication) Implements IExplorerExtension.OnShutdown
			RaiseEvent OnShutdown(Me)
		End Sub

		Public Function CommandSites() As IEnumerable(Of CommandSite) Implements IExplorerExtension.CommandSites
			Return _commandSites.ToArray()
		End Function

		Public Function DetailTabs() As IEnumerable(Of DetailPaneTab) Implements IExplorerExtension.DetailTabs
			Return _detailTabs.ToArray()
		End Function

		Public Function HiddenCommands() As IEnumerable(Of String) Implements IExplorerExtension.HiddenCommands
			Return _hiddenCommands.ToArray()
		End Function

	End Class
End Namespace
