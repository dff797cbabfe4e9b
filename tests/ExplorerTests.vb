Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Commands
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Loader.Vault
Imports Configurations = Zalnomex.Extension.iTools.Services.ConfigurationService

''' <summary>
''' The explorer's jobs, through the command set as the loader creates it. The licence stand-in
''' refuses, so the log-on attaches no handler: a test attaches the command set's own handler to
''' its command, as the log-on would, and executes the command.
''' </summary>
Public Class ExplorerTests

	''' <summary>
	''' The explorer over a store whose profile was saved on this machine as the configuration editor
	''' saves it (vault option and local mirror): the extension loaded, started and logged on.
	''' </summary>
	Private Class Explorer

		Public ReadOnly Property Extension As IExplorerExtension

		Public ReadOnly Property Commands As VaultExplorerCommands

		Public Sub New(store As Store, profile As iToolsConfiguration)
			store.Configure(profile)
			Host.Program.UseFullLocalPaths()
			Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(New ObservableCollection(Of iToolsConfiguration) From {profile}, Configurations.iToolsLocalConfigurationPath)
			Configurations.iToolsConfigurationsLocalDisc = Nothing
			Configurations.iToolsConfigurations = Nothing
			Extension = New LoaderExplorer()
			Dim application As New Host.Program.ExplorerApplication(store.Connection)
			Extension.OnStartup(application)
			Extension.OnLogOn(application)
			Dim entry = DirectCast(Extension, LoaderExplorer).Entries.Single()
			Commands = entry.GetType().GetProperty("_commands", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(entry)
		End Sub

	End Class

	''' <summary>A container of the class ids, checked.</summary>
	Private Shared Function Menu(Of T As MenuContainer)(container As T, ParamArray classIds As String()) As T
		For Each classId In classIds
			container.EntityClasses.Add(New EntityClass(classId) With {.ClassIdChecked = True, .InternalId = classId})
		Next
		Return container
	End Function

	<Fact>
	Public Sub Experiment()
		Dim store As New Store()
		Dim profile As New iToolsConfiguration("Test")
		With profile.General
			.EnableNumberReserve = True
			.EnableQuickNewFileDialog = True
			.EnableAttachmentManager = True
			.EnableWorkFolderManager = True
			.EnableFoldersReplication = True
			.EnableAttachFromDisc = True
			.EnableUsesWhereUsed = True
			.EnableAttachmentTab = True
		End With
		Dim queuers = Menu(New JobQueuerMenuContainer("Jobs") With {.DisplayName = "Jobs"}, "FILE", "ITEM", "CO", "FLDR", "Doc")
		Dim queuer = New JobQueuerBase("Pdf")
		queuer.Jobs.Add(New JobBase("Inventor.Create.pdf"))
		queuers.JobQueuers.Add(queuer)
		profile.JobQueuer.JobQueuerMenuContainers.Add(queuers)
		Dim collectors = Menu(New AttachmentCollectorMenuContainer("Collect") With {.DisplayName = "Collect"}, "FILE", "FLDR")
		collectors.AttachmentCollectors.Add(ConfigurationService.ToNewCommonConfiguration("AttachmentCollectorPdf"))
		profile.Attachment.AttachmentCollectorMenuContainers.Add(collectors)
		Dim projects = Menu(New QuickProjectMenuContainer("Projects") With {.DisplayName = "Projects"}, "FLDR")
		projects.QuickProjects.Add(New QuickProjectFolder("Project"))
		profile.QuickProject.QuickProjectMenuContainers.Add(projects)
		Dim news = Menu(New QuickNewMenuContainer("New") With {.DisplayName = "New"}, "FLDR")
		news.QuickNews.Add(New QuickNewFolder("Folder"))
		profile.QuickNew.QuickNewMenuContainers.Add(news)
		Dim processes = Menu(New QuickProcessMenuContainer("Run") With {.DisplayName = "Run"}, "FILE")
		processes.QuickProcesses.Add(New QuickProcess("Echo"))
		profile.QuickProcess.QuickProcessMenuContainers.Add(processes)
		Dim card As New DataCard("Card") With {.DisplayName = "Card"}
		card.EntityClasses.Add(New EntityClass("FILE") With {.ClassIdChecked = True})
		card.Tabs.Add(New DataCardTabControlTab("General"))
		profile.DataCard.DataCards.Add(card)
		profile.CommandsConfiguration.VaultExplorerHiddenCommands.Add(New VaultExplorerHiddenCommandBase("File.Delete"))
		Dim filters = Menu(New UsesFilterMenuContainer("Uses") With {.DisplayName = "Uses"}, "FILE")
		filters.UsesFilters.Add(New UsesFilterFile("Drawings"))
		profile.UsesFilter.UsesFilterMenuContainers.Add(filters)
		Dim explorer As New Explorer(store, profile)
		For Each site In explorer.Extension.CommandSites()
			Console.WriteLine($"site {site.Id} at {site.Location}: {String.Join(", ", site.Commands.Select(Function(x) x.Id))}")
		Next
		For Each detailTab In explorer.Extension.DetailTabs()
			Console.WriteLine($"tab {detailTab.Id} for {detailTab.SelectionType}")
		Next
		For Each hidden In explorer.Extension.HiddenCommands()
			Console.WriteLine($"hidden {hidden}")
		Next
	End Sub

End Class
