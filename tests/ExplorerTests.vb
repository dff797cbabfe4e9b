Imports System.Collections.ObjectModel
Imports System.IO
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
''' its command, as the log-on would, and executes the command on a selection.
''' </summary>
Public Class ExplorerTests

	''' <summary>
	''' The explorer over a store whose profile was saved on this machine as the configuration editor
	''' saves it (vault option and local mirror): the extension loaded, started and logged on.
	''' </summary>
	Private Class Explorer

		''' <summary>
		''' The store the explorer was built over. Execute uses its web services to turn each
		''' selection path into an explorer selection.
		''' </summary>
		Private ReadOnly _store As Store

		''' <summary>
		''' The loader's extension object. Tests call its discovery and lifecycle members directly:
		''' CommandSites, DetailTabs, HiddenCommands and OnShutdown.
		''' </summary>
		Public ReadOnly Property Extension As IExplorerExtension

		''' <summary>
		''' The command set inside the loader's only entry. Tests bind its handlers by name or call
		''' its public methods, because the log-on attached none.
		''' </summary>
		Public ReadOnly Property Commands As VaultExplorerCommands

		Public Sub New(store As Store, profile As iToolsConfiguration)
			_store = store
			' The profile reaches the store before the local file is written and before the
			' extension starts.
			store.Configure(profile)
			' Writes a one-element collection holding the profile, as JSON, to the local
			' configuration path. LogOnWithoutLicenceWritesNoMirrorAndAttachesNoHandler later
			' deletes this same file.
			Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(New ObservableCollection(Of iToolsConfiguration) From {profile}, Configurations.iToolsLocalConfigurationPath)
			' These are shared properties, so they keep their values from one test to the next.
			' Clearing both makes the extension read the profile just written instead of one
			' cached by an earlier test.
			Configurations.iToolsConfigurationsLocalDisc = Nothing
			Configurations.iToolsConfigurations = Nothing
			' Start-up and log-on run in the explorer's order, with one application object over
			' the store's connection.
			Extension = New LoaderExplorer()
			Dim application As New Host.Program.ExplorerApplication(store.Connection)
			Extension.OnStartup(application)
			Extension.OnLogOn(application)
			' Single throws unless the loader holds exactly one entry, so a test fails here if
			' loading produced none or several.
			Dim entry = DirectCast(Extension, LoaderExplorer).Entries.Single()
			' "_commands" is read as a non-public instance property by reflection. Its Object
			' value goes into a typed property without a cast, which needs late binding (Option
			' Strict off), as the CObj(...).ViewModel calls below do.
			Commands = entry.GetType().GetProperty("_commands", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(entry)
		End Sub

		''' <summary>
		''' Searches the commands of every site in site order and returns the first whose id
		''' matches.
		''' </summary>
		Public Function Command(id As String) As CommandItem
			' First throws when no site holds the id, so a test that names a command the profile
			' did not produce fails at this call.
			Return Extension.CommandSites().SelectMany(Function(x) x.Commands).First(Function(x) x.Id = id)
		End Function

		''' <summary>Attaches the command set's handler (by name) to the command as the log-on would, and runs it on the entities.</summary>
		Public Function Execute(command As CommandItem, handler As String, ParamArray entities As String()) As CommandContext
			' Binds the instance method named by handler on Commands. CreateDelegate throws if
			' that method does not fit EventHandler(Of CommandItemEventArgs). Each call adds one
			' more handler, so calling Execute twice on the same command would run the handler
			' twice.
			AddHandler command.Execute, DirectCast([Delegate].CreateDelegate(GetType(EventHandler(Of CommandItemEventArgs)), Commands, handler), EventHandler(Of CommandItemEventArgs))
			' Each path becomes one selection. With no entities the context has an empty
			' selection, as ReserveNumbersTakesTheNumbersFromTheServer uses.
			Dim context As New CommandContext(entities.Select(Function(x) Host.Program.ToSelection(_store.WebServices, x)))
			command.OnExecute(context)
			' The context is returned so the caller can read what the handler left on it, such as
			' GoToLocation.
			Return context
		End Function

	End Class

	''' <summary>A container for the class ids, checked.</summary>
	Private Shared Function Menu(Of T As MenuContainer)(container As T, ParamArray classIds As String()) As T
		' Copies Name to DisplayName, so the container has a label for its menu.
		container.DisplayName = container.Name
		For Each classId In classIds
			' Each class id becomes a checked entity class whose internal id is the same string.
			' The tests then name the resulting sites and commands as class id, a dot and the
			' container's or member's id, for example "FILE." & queuers.Id.
			container.EntityClasses.Add(New EntityClass(classId) With {.ClassIdChecked = True, .InternalId = classId})
		Next
		' Returns the same instance typed as T, so callers keep the specific collections such as
		' JobQueuers or QuickProjects.
		Return container
	End Function

	''' <summary>A profile whose job menu for the class ids queues a job of the type.</summary>
	Private Shared Function JobMenu(jobType As String, ParamArray classIds As String()) As iToolsConfiguration
		' One profile, one container named "Jobs", one queuer "Pdf" and one job. Callers reach
		' that queuer as JobQueuerMenuContainers(0).JobQueuers(0).
		Dim profile As New iToolsConfiguration("Test")
		Dim queuers = Menu(New JobQueuerMenuContainer("Jobs"), classIds)
		Dim queuer As New JobQueuerBase("Pdf")
		queuer.Jobs.Add(New JobBase(jobType))
		queuers.JobQueuers.Add(queuer)
		profile.JobQueuer.JobQueuerMenuContainers.Add(queuers)
		Return profile
	End Function

	''' <summary>
	''' Every reflection lookup below uses these flags. They find public and non-public instance
	''' members alike and skip shared ones.
	''' </summary>
	Private Const Members = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

	''' <summary>
	''' A view of the program as its constructor builds it, without its markup (which can't be loaded
	''' here): the named elements the code uses (paths such as "NumberingSchemeControl.NumberingSchemeCombobox")
	''' are made as the markup would make them, then each view gets its view model, the inner views first.
	''' </summary>
	Private Shared Function View(Of T)(ParamArray elements As String()) As T
		' The root view is made without running any constructor, so InitializeComponent never
		' loads markup and every field starts at its default.
		Dim result = DirectCast(Uncreated(GetType(T)), T)
		' Paths are walked one segment at a time. Paths that share a prefix reuse the objects
		' already made. For example, "A.B.C" and then "A.B.D" create A and B once and then fill C
		' and D on that same B.
		For Each path In elements
			Dim owner As Object = result
			For Each name In path.Split("."c)
				Dim member = owner.GetType().GetProperty(name, Members)
				' Only empty members are filled. A member whose type has InitializeComponent is
				' made uncreated like the root; any other type needs a public parameterless
				' constructor for Activator.CreateInstance.
				If member.GetValue(owner) Is Nothing Then member.SetValue(owner, If(IsView(member.PropertyType), Uncreated(member.PropertyType), Activator.CreateInstance(member.PropertyType)))
				owner = member.GetValue(owner)
			Next
		Next
		' View models are attached only after every named element exists, so a view model whose
		' constructor reads those elements finds them.
		WithViewModels(result)
		Return result
	End Function

	Private Shared Function IsView(type As Type) As Boolean
		' GetMethod without flags sees only public methods, so a type counts as a view only if
		' InitializeComponent is public.
		Return type.GetMethod("InitializeComponent") IsNot Nothing
	End Function

	Private Shared Function Uncreated(viewType As Type) As Object
		' GetUninitializedObject skips constructors and field initialisers alike, so the object
		' starts with every field zeroed or Nothing.
		Return Runtime.Serialization.FormatterServices.GetUninitializedObject(viewType)
	End Function

	Private Shared Sub WithViewModels(view As Object)
		' Depth-first: inner views that were made get their view models first. An outer view model
		' built afterwards therefore finds inner ones already in place. Members left Nothing are
		' skipped.
		For Each inner In view.GetType().GetProperties(Members).Where(Function(x) IsView(x.PropertyType)).Select(Function(x) x.GetValue(view)).Where(Function(x) x IsNot Nothing)
			WithViewModels(inner)
		Next
		' ViewModel may be a property or a field. SingleOrDefault gives Nothing when neither
		' exists and throws if more than one member carries the name.
		Dim viewModel = view.GetType().GetMember("ViewModel", Members).SingleOrDefault()
		Dim viewModelType = If(TryCast(viewModel, PropertyInfo)?.PropertyType, TryCast(viewModel, FieldInfo)?.FieldType)
		' Views with no ViewModel member, or with a read-only ViewModel property, keep theirs
		' unset.
		If viewModelType Is Nothing OrElse (TypeOf viewModel Is PropertyInfo AndAlso Not DirectCast(viewModel, PropertyInfo).CanWrite) Then Return
		' Prefers a public constructor taking the view itself and otherwise falls back to the
		' parameterless one.
		Dim made = If(viewModelType.GetConstructor({view.GetType()}) IsNot Nothing, Activator.CreateInstance(viewModelType, view), Activator.CreateInstance(viewModelType))
		' The value is written through whichever kind of member was found.
		If TypeOf viewModel Is PropertyInfo Then DirectCast(viewModel, PropertyInfo).SetValue(view, made) Else DirectCast(viewModel, FieldInfo).SetValue(view, made)
	End Sub

	''' <summary>A named element of a view, by its path.</summary>
	Private Shared Function Element(view As Object, path As String) As Object
		' Only reads along the path and creates nothing. Every segment must already hold an
		' object, as View made it.
		For Each name In path.Split("."c)
			' The parameter is reused as the cursor, so after the loop it holds the element at the
			' end of the path.
			view = view.GetType().GetProperty(name, Members).GetValue(view)
		Next
		Return view
	End Function

	''' <summary>
	''' What the program reported as an error while the action ran (the stand-ins' dialogs write it to the
	''' error output); a view the action could not create counts as reported.
	''' </summary>
	Private Shared Function Errors(action As Action) As String
		' The original writer is kept so the Finally block can put it back even when the action
		' throws.
		Dim original = Console.Error
		Dim written As New StringWriter()
		Console.SetError(written)
		Try
			action()
		Catch ex As PlatformNotSupportedException
			' A thrown PlatformNotSupportedException is caught and its message added to the text.
			' A check for "WPF views can't be shown here" then passes whether the text was written
			' or thrown. Any other exception still propagates, after the writer is restored.
			written.WriteLine(ex.Message)
		Finally
			Console.SetError(original)
		End Try
		' Returns an empty string when nothing was reported, which is what Assert.Empty checks in
		' the log-on test.
		Return written.ToString()
	End Function

	''' <summary>
	''' Waits until background work is done, handling what it hands back to this thread meanwhile as
	''' the explorer's message loop does (the command set's Windows Forms control made this the UI thread).
	''' </summary>
	Private Shared Sub WaitFor(done As Func(Of Boolean))
		' At most 400 rounds 50 ms apart, which is about 20 seconds before giving up.
		For wait = 1 To 400
			If done() Then Return
			' DoEvents runs the Windows Forms messages queued for this thread, so work posted back
			' here by background tasks can finish while the test waits.
			System.Windows.Forms.Application.DoEvents()
			Threading.Thread.Sleep(50)
		Next
		' One last check after the rounds run out turns a timeout into a failed assertion instead
		' of a silent return.
		Assert.True(done())
	End Sub

	Private Shared Function Jobs(store As Store) As Autodesk.Connectivity.WebServices.Job()
		' Asks for at most Integer.MaxValue jobs queued since DateTime.MinValue, so every job in
		' the store is returned.
		Return store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue)
	End Function

#Region "Jobs"

	<Fact>
	Public Sub QueueJobsQueuesTheMenusJobForTheSelectedFiles()
		Dim store As New Store()
		Dim file = store.AddFile("$/Designs/Bracket.idw")
		Dim profile = JobMenu("Inventor.Create.pdf", "FILE")
		Dim explorer As New Explorer(store, profile)

		' The command's id is the class id, a dot and the queuer's id, matching the site naming
		' that Menu sets up.
		explorer.Execute(explorer.Command("FILE." & profile.JobQueuer.JobQueuerMenuContainers(0).JobQueuers(0).Id), "QueueJobs", "$/Designs/Bracket.idw")

		' Single also proves that exactly one job was queued for the one selected file.
		Dim job = Jobs(store).Single()
		Assert.Equal("Inventor.Create.pdf", job.Typ)
		Assert.Equal(file.Id.ToString(), job.ParamArray.First(Function(x) x.Name = "EntityId").Val)
		' The job records the user of the store's connection as the one who queued it.
		Assert.Equal("Administrator", job.ParamArray.First(Function(x) x.Name = "QueuedByUserName").Val)
	End Sub

	<Fact>
	Public Sub ReplicateFoldersCreatesTheWorkFolderOfTheFolderAndItsSubfolders()
		Dim store As New Store()
		store.AddFile("$/Designs/Frames/Left/Beam.ipt")
		store.AddFile("$/Designs/Frames/Cost$/Sheet.xlsx")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableFoldersReplication = True
		Dim explorer As New Explorer(store, profile)

		' The folder's whole subtree is replicated, not only the selected folder.
		explorer.Execute(explorer.Command("iTools.ReplicatefolderCommandId"), "ReplicateFolders", "$/Designs/Frames")

		' Local paths mirror the vault path below "$/" inside the store's WorkingFolder; for
		' example, "$/Designs/Frames/Left" becomes WorkingFolder/Designs/Frames/Left.
		Assert.True(Directory.Exists(Path.Combine(store.Folder, "WorkingFolder", "Designs", "Frames", "Left")))
		' A "$" inside a folder name stays part of the name.
		Assert.True(Directory.Exists(Path.Combine(store.Folder, "WorkingFolder", "Designs", "Frames", "Cost$")))
	End Sub

	<Fact>
	Public Sub SynchronizeWorkfolderDownloadsTheFolderAndRecordsItsState()
		Dim store As New Store()
		store.AddFile("$/Library/Std/Nut.ipt")
		Dim shutdownScript = store.AddFile("$/Scripts/stop.cmd")
		Dim profile As New iToolsConfiguration("Test")
		' The shutdown script lies outside the synchronized folder, and the id "7" is what the
		' state must record.
		profile.WorkFolder.Synchronizations.Add(New SynchronizationFolder("Library") With {.Folder = store.WebServices.DocumentService.GetFolderByPath("$/Library"), .ShutdownScript = shutdownScript, .SynchronizationId = "7"})
		Dim explorer As New Explorer(store, profile)

		' Called directly, since synchronizing is a public method of the command set and not a
		' menu command.
		explorer.Commands.SynchronizeWorkfolder()

		Assert.True(IO.File.Exists(Path.Combine(store.Folder, "WorkingFolder", "Library", "Std", "Nut.ipt")))
		' The shutdown script is downloaded too, even though it lies outside $/Library.
		Assert.True(IO.File.Exists(Path.Combine(store.Folder, "WorkingFolder", "Scripts", "stop.cmd")))
		' The state file holds a list with one status per synchronization. Here there is one, with
		' the id and the downloaded script's local path.
		Dim state = Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of List(Of SynchronizationStatus))(Configurations.iToolsWorkfolderSynchronizationStatesPath).Single()
		Assert.Equal("7", state.LastSynchronizedId)
		Assert.EndsWith("stop.cmd", state.ShutDownScripts.Single())
	End Sub

	<Fact>
	Public Sub ShutdownRunsTheRecordedShutdownScriptsOnce()
		Dim store As New Store()
		Dim script = Path.Combine(store.Folder, "stop.sh")
		' The script proves it ran by writing stopped.txt. It needs a shell and the execute bit
		' that chmod sets, so the test relies on a Unix-like host.
		IO.File.WriteAllText(script, $"#!/bin/sh{vbLf}echo stopped > ""{store.Folder}/stopped.txt""{vbLf}")
		Process.Start("chmod", $"+x ""{script}""").WaitForExit()
		Dim profile As New iToolsConfiguration("Test")
		Dim synchronization As New SynchronizationFolder("Library")
		profile.WorkFolder.Synchronizations.Add(synchronization)
		Dim explorer As New Explorer(store, profile)
		' The recorded state is written after the explorer is built, so the shutdown finds exactly
		' this one script in the list.
		Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString({New SynchronizationStatus(synchronization) With {.ShutDownScripts = New List(Of String) From {script}}}, Configurations.iToolsWorkfolderSynchronizationStatesPath)

		explorer.Extension.OnShutdown(New Host.Program.ExplorerApplication(store.Connection))

		Dim stopped = Path.Combine(store.Folder, "stopped.txt")
		' The script runs as a separate process, so the test waits for its output file instead of
		' checking at once.
		WaitFor(Function() IO.File.Exists(stopped))
		' Once run, the script is removed from the recorded list, so a later shutdown would not
		' run it again.
		Assert.Empty(Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of List(Of SynchronizationStatus))(Configurations.iToolsWorkfolderSynchronizationStatesPath).Single().ShutDownScripts)
	End Sub

	<Fact>
	Public Sub WorkfolderManagerDeletesTheSelectedLocalFilesAndPurgesUnchangedCopies()
		Dim store As New Store()
		Dim vaulted = store.AddFile("$/Designs/Bracket.ipt")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableWorkFolderManager = True
		Dim explorer As New Explorer(store, profile)
		Dim designs = Path.Combine(store.Folder, "WorkingFolder", "Designs")
		' Downloading the vaulted file creates the Designs work folder. Notes.txt, written next,
		' is a local file with no vault counterpart.
		store.VaultService.AcquireFileProgress(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(store.Connection, vaulted))
		IO.File.WriteAllText(Path.Combine(designs, "Notes.txt"), "local")

		' The command opens the manager window, which can't be created here; its view model does the work.
		Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer.Execute(explorer.Command("iTools.ManageWorkfolderCommandId"), "ManageWorkfolder", "$/Designs")))
		' FilesListView is built because deleting reads the list view's selected items.
		Dim control = View(Of Zalnomex.Common.Vault.Views.Controls.WorkfolderManagerControl)("FilesListView")
		Dim manager = control.ViewModel
		' A search before a root folder is chosen reports its error.
		manager.FindNonVaultedFilesCommand.Execute(Nothing)
		' Status may be Nothing before any search, so If(..., "") keeps StartsWith from failing
		' while waiting.
		WaitFor(Function() If(manager.Status, "").StartsWith("Error:"))
		manager.RootFolder = store.Connection.FolderManager.GetFoldersByIds({store.WebServices.DocumentService.GetFolderByPath("$/Designs").Id}).Values.Single()
		manager.SelectedWorkfolderEntity = New Zalnomex.Common.Vault.Models.WorkfolderEntity(Path.Combine(designs, "Notes.txt"))
		manager.Files.Add(manager.SelectedWorkfolderEntity)
		' The item is both in Files and selected in the list view, as a user's click would leave
		' it.
		CObj(control).FilesListView.SelectedItems.Add(manager.SelectedWorkfolderEntity)
		manager.DeleteSelectedFilesCommand.Execute(Nothing)
		' Deletion runs in the background and reports through Status, hence the wait before
		' purging.
		WaitFor(Function() If(manager.Status, "").StartsWith("Files in list"))
		manager.PurgeWorkfolderCommand.Execute(Nothing)
		WaitFor(Function() manager.Status = "Purge done...")

		Assert.Empty(manager.Files)
		' The folder is gone once Notes.txt is deleted and the unchanged Bracket.ipt is purged,
		' leaving nothing in it.
		Assert.False(Directory.Exists(designs))
	End Sub

	<Fact>
	Public Sub FetchingFilesAgainKeepsTheLocallyEditedOne()
		Dim store As New Store()
		Dim files = {store.AddFile("$/Designs/Bracket.ipt"), store.AddFile("$/Designs/Plate.ipt")}.Select(Function(x) New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(store.Connection, x)).ToArray()
		store.VaultService.AcquireFilesProgress(files)
		Dim bracket = Path.Combine(store.Folder, "WorkingFolder", "Designs", "Bracket.ipt")
		' Clears attributes such as read-only that the download may have set, so the next write
		' succeeds.
		IO.File.SetAttributes(bracket, FileAttributes.Normal)
		IO.File.WriteAllText(bracket, "edited")

		' Fetching the same iterations again must leave the locally changed copy alone.
		store.VaultService.AcquireFilesProgress(files)

		Assert.Equal("edited", IO.File.ReadAllText(bracket))
	End Sub

	<Fact>
	Public Sub ReserveNumbersTakesTheNumbersFromTheServer()
		Dim store As New Store()
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableNumberReserve = True
		Dim explorer As New Explorer(store, profile)

		' The command opens the reservation window, which can't be created here; its control's view model generates the numbers.
		Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer.Execute(explorer.Command("iTools.ReserveNumbersCommandId"), "ReserveNumbers")))
		Dim reserve = View(Of Zalnomex.Common.Vault.Views.Controls.ReserveNumbersControl)("NumberingSchemeControl.NumberingSchemeCombobox.NumberingSchemeCombobox", "NumberingSchemeControl.NumberingSchemeCombobox.NumberingSchemeInputControlsWrapPanel")
		' Three numbers are asked for, so "000001" to "000003" are expected from a fresh
		' sequential scheme.
		reserve.ViewModel.RangeToReserve = 3
		reserve.ViewModel.GenerateNumbersCommand.Execute(Nothing)

		' The numbers come back as one string with one number per line; empty entries are removed
		' so a trailing newline adds no element.
		Assert.Equal({"000001", "000002", "000003"}, reserve.ViewModel.ReservedNumbers.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
		' The server hands out "000004" next, which shows that the three numbers were taken from
		' the server's sequence and not only generated locally.
		Assert.Equal("000004", store.WebServices.DocumentService.GenerateFileNumber(CObj(Element(reserve, "NumberingSchemeControl")).ViewModel.SelectedScheme.Scheme.SchmID, Nothing))
	End Sub

	<Fact>
	Public Sub NewFolderCreatesANumberedFolderOfTheCategoryUnderTheSelectedFolder()
		Dim store As New Store()
		store.AddFile("$/Projects/readme.txt")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableQuickNewFileDialog = True
		Dim explorer As New Explorer(store, profile)

		' The command opens the new-folder window, which can't be created here; the window's view model creates the folder.
		Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer.Execute(explorer.Command("iTools.QuickNewFolderCommandId"), "QuickNewFolderDialog", "$/Projects")))
		Dim window = View(Of Zalnomex.Extension.iTools.Views.Windows.QuickNewFolderWindow)(
			"QuickNewFolderNumberingSchemeCombobox.NumberingSchemeCombobox.NumberingSchemeCombobox", "QuickNewFolderNumberingSchemeCombobox.NumberingSchemeCombobox.NumberingSchemeInputControlsWrapPanel",
			"QuickNewFolderCategoryCombobox.CategoryCombobox.CategoryCombobox")
		' Picks the scheme and category by name, as the comboboxes would after a user's choice.
		' "Sequential" and "Base" are names the store offers.
		CObj(Element(window, "QuickNewFolderNumberingSchemeCombobox.NumberingSchemeCombobox")).ViewModel.SelectedSchemeName = "Sequential"
		CObj(Element(window, "QuickNewFolderCategoryCombobox.CategoryCombobox")).ViewModel.SelectedCategoryName = "Base"
		Dim context As New CommandContext({Host.Program.ToSelection(store.WebServices, "$/Projects")})
		' CreateNewFolder is called directly with the built window, the parent folder and event
		' arguments over the same context.
		explorer.Commands.CreateNewFolder(window, store.Connection.FolderManager.GetFoldersByIds({store.WebServices.DocumentService.GetFolderByPath("$/Projects").Id}).Values.Single(), New CommandItemEventArgs(context))

		' The folder's name is the scheme's first number, "000001", under the selected folder.
		Dim folder = store.WebServices.DocumentService.GetFolderByPath("$/Projects/000001")
		Assert.Equal("Base", folder.Cat.CatName)
		' The context is sent to the new folder, so the explorer would navigate there.
		Assert.Equal("$/Projects/000001", context.GoToLocation.Path)
	End Sub

	<Fact>
	Public Sub NewFileCopiesTheTemplateUnderANumberWithTheCategoryIntoTheChosenFolder()
		Dim store As New Store()
		Dim template = store.AddFile("$/Templates/Part.ipt", "template")
		store.AddFile("$/Designs/readme.txt")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableQuickNewFileDialog = True
		profile.General.QuickNewTemplatesFolder = store.WebServices.DocumentService.GetFolderByPath("$/Templates")
		Dim explorer As New Explorer(store, profile)
		Dim designs = store.Connection.FolderManager.GetFoldersByIds({store.WebServices.DocumentService.GetFolderByPath("$/Designs").Id}).Values.Single()

		' The command opens the new-file window, which can't be created here; the window's view model creates the file.
		Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer.Execute(explorer.Command("iTools.QuickNewFileCommandId"), "QuickNewFileDialog", "$/Designs")))
		Dim window = View(Of Zalnomex.Extension.iTools.Views.Windows.QuickNewFileWindow)("SelectFolderControl",
			"QuickNewFileNumberingSchemeCombobox.NumberingSchemeCombobox.NumberingSchemeCombobox", "QuickNewFileNumberingSchemeCombobox.NumberingSchemeCombobox.NumberingSchemeInputControlsWrapPanel",
			"QuickNewFileCategoryCombobox.CategoryCombobox.CategoryCombobox", "QuickNewFileTemplateCombobox.FileCombobox.EntityCombobox")
		' The lists of templates and start folders can't be filled here (their entries carry WPF images and views):
		' the user's picks are set as the lists set them.
		CObj(Element(window, "QuickNewFileTemplateCombobox.FileCombobox")).ViewModel.SelectedEntity = New Entity(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(store.Connection, template))
		CObj(Element(window, "QuickNewFileNumberingSchemeCombobox.NumberingSchemeCombobox")).ViewModel.SelectedSchemeName = "Sequential"
		CObj(Element(window, "QuickNewFileCategoryCombobox.CategoryCombobox")).ViewModel.SelectedCategoryName = "Base"
		' The chosen folder, not the command's selection alone, decides where the file goes.
		CObj(Element(window, "SelectFolderControl")).ViewModel.SelectedFolder = designs
		Dim context As New CommandContext({Host.Program.ToSelection(store.WebServices, "$/Designs")})
		explorer.Commands.CreateNewDocument(window, designs, New CommandItemEventArgs(context))

		' The new file keeps the template's extension, with the generated number as its name.
		Dim file = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/000001.ipt"}).Single()
		Assert.Equal("Base", file.Cat.CatName)
		' The content of the downloaded file proves that the template's bytes were copied.
		Assert.Equal("template", Text.Encoding.UTF8.GetString(store.Download(file)))
		Assert.Equal("$/Designs/000001.ipt", context.GoToLocation.Path)
	End Sub

	''' <summary>
	''' A template without subfolders: the template's subfolders are read as the explorer shows them, with
	''' WPF images that Mono can't freeze (its Freezable.Freeze is not implemented).
	''' </summary>
	<Fact>
	Public Sub QuickProjectCreatesTheProjectFolderFromTheTemplateAndStopsWhenTheTemplateIsRemoved()
		Dim store As New Store()
		store.AddFile("$/Templates/Project/readme.txt")
		store.AddFile("$/Projects/readme.txt")
		store.AddFile("$/Archive/readme.txt")
		Dim profile As New iToolsConfiguration("Test")
		Dim projects = Menu(New QuickProjectMenuContainer("Projects"), "FLDR")
		Dim project As New QuickProjectFolder("Project") With {.TemplateFolder = store.WebServices.DocumentService.GetFolderByPath("$/Templates/Project")}
		' The root folder's configured name is used as it stands, with no numbering.
		project.RootFolder.Name = "P-100"
		projects.QuickProjects.Add(project)
		profile.QuickProject.QuickProjectMenuContainers.Add(projects)
		Dim explorer As New Explorer(store, profile)

		' Executing on $/Projects creates P-100 there, with the category checked next.
		Dim context = explorer.Execute(explorer.Command(project.Id), "QuickProject", "$/Projects")

		Assert.Equal("Base", store.WebServices.DocumentService.GetFolderByPath("$/Projects/P-100").Cat.CatName)
		' The project folder is also created in the local work folder.
		Assert.True(Directory.Exists(Path.Combine(store.Folder, "WorkingFolder", "Projects", "P-100")))
		Assert.Equal("$/Projects/P-100", context.GoToLocation.Path)
		' A second run keeps the configured root folder name.
		Dim again As New CommandContext({Host.Program.ToSelection(store.WebServices, "$/Archive")})
		' The handler stays attached from the first run, so OnExecute alone runs it again, this
		' time under $/Archive.
		explorer.Command(project.Id).OnExecute(again)
		' The null-conditional access lets the assertion report a missing location instead of
		' throwing.
		Assert.Equal("$/Archive/P-100", again.GoToLocation?.Path)

		' With the template folder deleted, the next run must report it and stop.
		store.WebServices.DocumentService.DeleteFolderHierarchy(project.TemplateFolder.Id)
		Assert.Contains("Template removed for project $/Templates/Project, commmand aborted", Errors(Sub() explorer.Command(project.Id).OnExecute(New CommandContext({Host.Program.ToSelection(store.WebServices, "$/Projects")}))))
	End Sub

	<Fact>
	Public Sub QuickProcessStartsTheProgramOfItsSchemesWithTheSelectionsProperties()
		Dim store As New Store()
		store.AddFile("$/Designs/Bracket.ipt")
		Dim program = Path.Combine(store.Folder, "show.sh")
		' The script writes its first argument to shown.txt, which is how the test sees what the
		' process received.
		IO.File.WriteAllText(program, $"#!/bin/sh{vbLf}echo ""$1"" > ""{store.Folder}/shown.txt""{vbLf}")
		Process.Start("chmod", $"+x ""{program}""").WaitForExit()
		Dim profile As New iToolsConfiguration("Test")
		Dim processes = Menu(New QuickProcessMenuContainer("Run"), "FILE")
		Dim show As New QuickProcess("Show") With {.PathScheme = New PathSchemeBase("Program"), .ArgumentScheme = New PathSchemeBase("Arguments")}
		show.PathScheme.SchemeItems.Add(New PathSchemeItemStatic With {.StaticText = program})
		' The argument scheme resolves the selection's ClientFileName property, so Bracket.ipt
		' arrives as $1.
		show.ArgumentScheme.SchemeItems.Add(New PathSchemeItemPropertyVault With {.PropertyDefinition = store.VaultService.PropertyDefinitions("FILE").First(Function(x) x.SysName = "ClientFileName")})
		processes.QuickProcesses.Add(show)
		profile.QuickProcess.QuickProcessMenuContainers.Add(processes)
		Dim explorer As New Explorer(store, profile)

		explorer.Execute(explorer.Command("FILE." & show.Id), "QuickProcess", "$/Designs/Bracket.ipt")

		Dim shown = Path.Combine(store.Folder, "shown.txt")
		' The file can exist before echo has written to it, so the wait also requires some
		' content.
		WaitFor(Function() IO.File.Exists(shown) AndAlso IO.File.ReadAllText(shown).Length > 0)
		Assert.Equal("Bracket.ipt", IO.File.ReadAllText(shown).Trim())
	End Sub

	<Fact>
	Public Sub CollectAttachmentsCopiesTheSelectionsAttachmentsToTheTargetAndTheClipboard()
		Dim store As New Store()
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		Dim pdf = store.AddFile("$/Designs/Bracket.pdf", "%PDF drawing")
		' Attaches the PDF to the drawing, so the drawing has exactly one attachment to collect.
		store.VaultService.UpdateFileAttachments(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(store.Connection, drawing), {New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(store.Connection, pdf)}, Zalnomex.Common.Vault.Enums.AttachDetach.Attach)
		Dim target = Path.Combine(store.Folder, "Collected")
		Directory.CreateDirectory(target)
		Dim profile As New iToolsConfiguration("Test")
		Dim collectors = Menu(New AttachmentCollectorMenuContainer("Collect"), "FILE")
		Dim collector As New AttachmentCollectorBase("Attachments") With {.CopyToTarget = True, .CopyToTargetPath = target}
		collectors.AttachmentCollectors.Add(collector)
		profile.Attachment.AttachmentCollectorMenuContainers.Add(collectors)
		Dim explorer As New Explorer(store, profile)

		explorer.Execute(explorer.Command("FILE." & collector.Id), "CollectAttachments", "$/Designs/Bracket.idw")

		Dim collected = Path.Combine(target, "Bracket.pdf")
		Assert.Equal("%PDF drawing", IO.File.ReadAllText(collected))
		' The clipboard holds exactly the one copied file's path as a file-drop list.
		Assert.Equal({collected}, System.Windows.Forms.Clipboard.GetFileDropList().Cast(Of String)())
	End Sub

	''' <summary>
	''' Attach from disc can't run past its file dialog here (a Windows Forms dialog waits for a user, and
	''' the naming dialog's view model builds the folder picker's views): its start refuses a locked entity.
	''' </summary>
	<Fact>
	Public Sub AttachFromDiscRefusesALockedEntity()
		Dim store As New Store()
		' The Released state is what makes the drawing count as locked for this command.
		store.ChangeState(store.AddFile("$/Designs/Bracket.idw"), "Released")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableAttachFromDisc = True
		Dim explorer As New Explorer(store, profile)

		Assert.Contains("Entity locked Bracket.idw, command aborted", Errors(Sub() explorer.Execute(explorer.Command("iTools.AttachFromDiscCommandId"), "AttachFromDisc", "$/Designs/Bracket.idw")))
	End Sub

	<Fact>
	Public Sub LogOnWithoutLicenceWritesNoMirrorAndAttachesNoHandler()
		Dim store As New Store()
		store.AddFile("$/Designs/Bracket.ipt")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableAttachmentManager = True
		Dim explorer As New Explorer(store, profile)
		' The local file is deleted first, so its absence after the log-on shows the log-on did
		' not write it.
		IO.File.Delete(Configurations.iToolsLocalConfigurationPath)

		' A second log-on on the already started extension, with the licence still refused.
		explorer.Extension.OnLogOn(New Host.Program.ExplorerApplication(store.Connection))

		Assert.False(IO.File.Exists(Configurations.iToolsLocalConfigurationPath))
		' With its handler attached the command would open its window, which can't be made here.
		Dim command = explorer.Command("iTools.AttachmentsFileCommandId")
		' No output at all shows that no handler ran, because one that ran would report that its
		' window can't be made.
		Assert.Empty(Errors(Sub() command.OnExecute(New CommandContext({Host.Program.ToSelection(store.WebServices, "$/Designs/Bracket.ipt")}))))
	End Sub

#End Region

#Region "Rules"

	<Fact>
	Public Sub MenusAndTabsFollowTheLocalProfile()
		Dim store As New Store()
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableNumberReserve = True
		profile.General.EnableFoldersReplication = True
		' "Doc" is neither a file nor a change-order class, so its site is expected to be an
		' extension-type location.
		Dim queuers = Menu(New JobQueuerMenuContainer("Jobs"), "FILE", "CO", "Doc")
		Dim queuer As New JobQueuerBase("Pdf") With {.MultiSelect = False}
		queuers.JobQueuers.Add(queuer)
		' An inactive queuer must produce no command.
		queuers.JobQueuers.Add(New JobQueuerBase("Inactive") With {.IsActive = False})
		profile.JobQueuer.JobQueuerMenuContainers.Add(queuers)
		' An inactive container must produce no site, which the count of five below confirms.
		profile.JobQueuer.JobQueuerMenuContainers.Add(Menu(New JobQueuerMenuContainer("Off") With {.IsActive = False}, "FILE"))
		Dim card As New DataCard("Card") With {.DisplayName = "Card"}
		card.EntityClasses.Add(New EntityClass("ITEM") With {.ClassIdChecked = True})
		card.Tabs.Add(New DataCardTabControlTab("General"))
		profile.DataCard.DataCards.Add(card)
		Dim explorer As New Explorer(store, profile)

		Dim sites = explorer.Extension.CommandSites().ToDictionary(Function(x) x.Id)
		' ReserveNumbers joins the two fixed tools commands because EnableNumberReserve is on.
		Assert.Equal({"iTools.ManageiToolsConfigurationCommandId", "iTools.AboutCommandId", "iTools.ReserveNumbersCommandId"}, sites("ToolsMenu").Commands.Select(Function(x) x.Id))
		Assert.Equal({"iTools.ReplicatefolderCommandId"}, sites("FolderContextMenu").Commands.Select(Function(x) x.Id))
		Assert.Equal(CommandSiteLocation.FileContextMenu, sites("FILE." & queuers.Id).Location)
		Assert.Equal(CommandSiteLocation.ChangeOrderContextMenu, sites("CO." & queuers.Id).Location)
		Assert.Equal(CommandSiteLocationType.ExtensionType, sites("Doc." & queuers.Id).Location.LocationType)
		Dim custom = sites("Doc." & queuers.Id).Commands.Single()
		Assert.Equal("Doc." & queuer.Id, custom.Id)
		Assert.Equal(New SelectionTypeId("Doc"), custom.NavigationTypes.Single())
		' MultiSelect = False on the queuer turns into a command that takes a single selection.
		Assert.False(custom.MultiSelectEnabled)
		' The five sites are the tools menu, the folder context menu and the job site for each of
		' FILE, CO and Doc.
		Assert.Equal(5, sites.Count)
		' The tab id is the class id, a dot and the card's name.
		Assert.Equal("ITEM.Card", explorer.Extension.DetailTabs().Single().Id)
	End Sub

	<Fact>
	Public Sub UsesFilterTabsStopTheStartAtTheirViews()
		Dim store As New Store()
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableNumberReserve = True
		Dim filters = Menu(New UsesFilterMenuContainer("Uses"), "FILE")
		filters.UsesFilters.Add(New UsesFilterFile("Drawings"))
		profile.UsesFilter.UsesFilterMenuContainers.Add(filters)

		Dim explorer As Explorer = Nothing
		' The uses-filter tab's view is created while the explorer is built, so the construction
		' itself runs inside Errors.
		Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer = New Explorer(store, profile)))

		' The filter tabs are the first step after the two fixed commands: none of the later ones runs.
		Assert.Equal({"iTools.ManageiToolsConfigurationCommandId", "iTools.AboutCommandId"}, explorer.Extension.CommandSites().Single().Commands.Select(Function(x) x.Id))
	End Sub

	<Fact>
	Public Sub HiddenCommandsStayForActiveMembersOfTheirEnabledGroups()
		Dim store As New Store()
		Dim profile As New iToolsConfiguration("Test")
		' The user name is the current process's, so the profile treats the running user as this
		' user.
		Dim me_ As New UserBase(Environment.UserName)
		Dim group As New UserGroupBase("Designers")
		group.UserMemberIds.Add(me_.Id)
		profile.General.Users.Add(me_)
		profile.General.UserGroups.Add(group)
		Dim shown As New VaultExplorerHiddenCommandBase("File.Delete")
		' File.Delete is enabled for the group the current user belongs to, so it stays visible.
		shown.EnabledUserGroupIds.Add(group.Id)
		profile.CommandsConfiguration.VaultExplorerHiddenCommands.Add(shown)
		' Folder.Delete names no enabled group, so it stays hidden for everyone.
		profile.CommandsConfiguration.VaultExplorerHiddenCommands.Add(New VaultExplorerHiddenCommandBase("Folder.Delete"))
		Dim explorer As New Explorer(store, profile)

		Assert.Equal({"Folder.Delete"}, explorer.Extension.HiddenCommands())
	End Sub

	<Fact>
	Public Sub QueueJobsForAnItemQueuesThemForItsFilesToWithTheItemAsParent()
		Dim store As New Store()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		' Runs the host program's item command on the file's path, which leaves an item built from
		' the file.
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		Dim item = store.WebServices.ItemService.GetItemsByFileId(file.Id).Single()
		Dim profile = JobMenu("Item.Update", "ITEM")
		Dim explorer As New Explorer(store, profile)

		' The selection for an item is written as "item:" followed by its number.
		explorer.Execute(explorer.Command("ITEM." & profile.JobQueuer.JobQueuerMenuContainers(0).JobQueuers(0).Id), "QueueJobs", "item:" & item.ItemNum)

		Dim queued = Jobs(store)
		' One job is queued for the item and one for its file, in that order.
		Assert.Equal({"ITEM", "FILE"}, queued.Select(Function(x) x.ParamArray.First(Function(p) p.Name = "EntityClassId").Val))
		' The file's job, the second, carries the item's id as its parent.
		Assert.Equal(item.Id.ToString(), queued(1).ParamArray.First(Function(p) p.Name = "ParentItemId").Val)
	End Sub

	<Fact>
	Public Sub QueueJobsOnlyForTheSelectedEntitiesThatMeetTheJobsConditions()
		Dim store As New Store()
		store.AddFile("$/Designs/Bracket.idw")
		store.AddFile("$/Designs/Bracket.ipt")
		Dim profile = JobMenu("Inventor.Create.pdf", "FILE")
		' The job's condition list limits it to files with the "idw" extension.
		profile.JobQueuer.JobQueuerMenuContainers(0).JobQueuers(0).Jobs(0).ConditionLists.Add(ConfigurationService.ExtensionConditionList("idw"))
		Dim explorer As New Explorer(store, profile)

		' Both files are selected, but only the drawing meets the condition.
		explorer.Execute(explorer.Command("FILE." & profile.JobQueuer.JobQueuerMenuContainers(0).JobQueuers(0).Id), "QueueJobs", "$/Designs/Bracket.idw", "$/Designs/Bracket.ipt")

		Assert.Equal(store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.idw"}).Single().Id.ToString(), Jobs(store).Single().ParamArray.First(Function(p) p.Name = "EntityId").Val)
	End Sub

#End Region

#Region "Windows"

	''' <summary>
	''' The commands and tabs whose result is a window: each reaches the creation of its view. (The data
	''' card's save writes the values of the card's fields, views its view model makes as the card loads.)
	''' </summary>
	<Fact>
	Public Sub WindowCommandsAndTabsReachTheirViews()
		Dim store As New Store()
		store.AddFile("$/Designs/Bracket.ipt")
		Dim profile As New iToolsConfiguration("Test")
		profile.General.EnableAttachmentManager = True
		profile.General.EnableUsesWhereUsed = True
		profile.General.EnableAttachmentTab = True
		Dim card As New DataCard("Card") With {.DisplayName = "Card"}
		card.EntityClasses.Add(New EntityClass("FILE") With {.ClassIdChecked = True})
		card.Tabs.Add(New DataCardTabControlTab("General"))
		profile.DataCard.DataCards.Add(card)
		Dim explorer As New Explorer(store, profile)

		' Each pair is a command id and the handler name that the log-on would attach to it.
		For Each entry In {("iTools.ManageiToolsConfigurationCommandId", "ManageConfiguration"), ("iTools.AboutCommandId", "About"), ("iTools.AttachmentsFileCommandId", "ManageAttachmentsFile")}
			Assert.Contains("WPF views can't be shown here", Errors(Sub() explorer.Execute(explorer.Command(entry.Item1), entry.Item2, "$/Designs/Bracket.ipt")))
		Next
		' Detail tabs are driven through SelectionChanged, with their handlers bound by name like
		' commands.
		For Each detailTab In {("iTools.FileUsesWhereUsedTabId", "UsesWhereUsedTabSelectionChanged"), ("iTools.FileAttachmentTabId", "AttachmentTabSelectionChanged"), ("FILE.Card", "DataCardTabSelectionChanged")}
			Dim paneTab = explorer.Extension.DetailTabs().Single(Function(x) x.Id = detailTab.Item1)
			AddHandler paneTab.SelectionChanged, DirectCast([Delegate].CreateDelegate(GetType(EventHandler(Of SelectionChangedEventArgs)), explorer.Commands, detailTab.Item2), EventHandler(Of SelectionChangedEventArgs))
			' Each tab gets a fresh instance of its control type in the selection context, as the
			' explorer passes one when a tab is shown.
			Assert.Contains("WPF views can't be shown here", Errors(Sub() paneTab.OnSelectionChanged(New SelectionContext(Host.Program.ToSelection(store.WebServices, "$/Designs/Bracket.ipt"), Activator.CreateInstance(paneTab.ControlType)))))
		Next
	End Sub

#End Region

End Class
