' The host example: does the part of the hosts (the explorer, the job processor and the server) over a
' stand-in store folder, through the loaders the real hosts call. See README, "Start".
Imports System.IO
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Loader.Vault
Imports VDF = Autodesk.DataManagement.Client.Framework
Imports iToolsConfigurationService = Zalnomex.Extension.iTools.Services.ConfigurationService

Public Module Program

	''' <summary>
	''' Printed for fewer than two arguments and for an unknown verb, and both cases return 1. Every
	''' verb reads its arguments by position from args(2) on, so a missing argument throws
	''' IndexOutOfRangeException, which Main catches and reports with exit code 2.
	''' </summary>
	Const Usage = "usage: Host STORE-FOLDER VERB ARGUMENTS
  add LOCAL-FILE VAULT-FOLDER          add a local file to a vault folder
  item VAULT-FILE                      assign a new item to a file
  new co NUMBER | new custent DEFINITION NAME
                                       create a change order or a custom object
  option NAME LOCAL-FILE               set a vault option from a local file
  property NAME CLASS[,CLASS...]       add a text property definition for entity classes (FILE, ITEM, CUSTENT, ...)
  project VAULT-FILE                   enforce the working folder and this Inventor project file
  state ENTITY STATE                   change the lifecycle state (the server extension is loaded)
  queue JOB-TYPE ENTITY [NAME=VALUE]   queue a job for an entity
  jobs                                 act as the job processor: run every queued job
  explorer COMMAND-ID ENTITY...        start the explorer extension, log on, run a command
  inventor VAULT-FILE                  start Inventor's add-in on the file's working copy, run Edit Properties
ENTITY: a vault path ($/Folder/File.ipt or $/Folder), item:NUMBER, co:NUMBER or custent:NAME"

	''' <summary>
	''' Exit codes are 0 on success, 1 for usage and 2 for any exception, whose message is printed.
	''' The jobs, explorer and inventor verbs return their own code. Setting HOST_DEBUG to any value
	''' also prints the full exception.
	''' </summary>
	Function Main(args As String()) As Integer
		If args.Length < 2 Then
			Console.WriteLine(Usage)
			Return 1
		End If
		' args(0) is made absolute against the caller's directory first, because UseStore then
		' makes it the current directory; UseStore also runs before LogOn so its environment
		' variables and configuration paths are in place for every verb.
		UseStore(Path.GetFullPath(args(0)))
		Try
			Dim connection = LogOn()
			Dim ws = connection.WebServiceManager
			Select Case args(1)
				Case "add"
					' The folder is found by path through the web service only for its id, then
					' fetched again through the folder manager, because AddFile takes the
					' framework's folder object.
					Dim folder = connection.FolderManager.GetFoldersByIds({ws.DocumentService.GetFolderByPath(args(3)).Id}).Values.First()
					' LOCAL-FILE is combined with the current directory, which UseStore set to the
					' store folder; an absolute LOCAL-FILE replaces it, as Path.Combine keeps the
					' second path when it is rooted.
					Dim file = connection.FileManager.AddFile(folder, "Added by the host example", Nothing, Nothing, FileClassification.None, False, New FilePathAbsolute(Path.GetFullPath(Path.Combine(Environment.CurrentDirectory, args(2)))))
					Console.WriteLine($"added {file.EntityName} (file id {file.EntityIterationId})")
				Case "item"
					Dim file = ws.DocumentService.FindLatestFilesByPaths({args(2)}).First()
					Console.WriteLine($"item {AssignItem(ws, file).ItemNum} assigned to {file.Name}")
				Case "new"
					If args(2) = "co" Then
						' The number is also used as the title, and the due date is thirty days
						' from now.
						Console.WriteLine($"change order {ws.ChangeOrderService.AddChangeOrder(args(3), args(3), String.Empty, DateTime.Now.AddDays(30)).Num} created")
					Else
						' An existing definition of that name is reused, and one is added only
						' when none matches, so running the verb twice with the same DEFINITION
						' gives two objects under one definition.
						Dim definition = ws.CustomEntityService.GetAllCustomEntityDefinitions().FirstOrDefault(Function(x) x.Name = args(3))
						If definition Is Nothing Then definition = ws.CustomEntityService.AddCustomEntityDefinition(args(3), args(3))
						Console.WriteLine($"custom object {ws.CustomEntityService.AddCustomEntity(definition.Id, args(4)).Name} created")
					End If
				Case "option"
					' The option's value is the whole text of the local file, read relative to the
					' store folder.
					ws.KnowledgeVaultService.SetVaultOption(args(2), IO.File.ReadAllText(Path.Combine(Environment.CurrentDirectory, args(3))))
					Console.WriteLine($"vault option {args(2)} set")
				Case "property"
					' CLASS is split on commas, so "FILE,ITEM" gives the entity classes FILE and
					' ITEM.
					Console.WriteLine($"property {ws.PropertyService.AddPropertyDefinition(args(2), DataType.Text, args(3).Split(","c)).DispName} added for {args(3)}")
				Case "project"
					UseProjectFile(ws, args(2))
					Console.WriteLine($"working folder and project file {args(2)} enforced")
				Case "state"
					' The server loader is loaded before the change so its extensions' handlers
					' are registered with the server's events when the lifecycle state changes.
					Call New LoaderWebService().OnLoad()
					Dim entity = Resolve(ws, args(2))
					' States of every lifecycle definition are searched by display name or system
					' name, and the first match wins, so a name shared by two definitions takes
					' the earlier one.
					Dim state = ws.LifeCycleService.GetAllLifeCycleDefinitions().SelectMany(Function(x) x.StateArray).First(Function(x) x.DispName = args(3) OrElse x.Name = args(3))
					' Files and items are changed by master id, looked up from the id Resolve
					' gives; custom objects take their own id.
					Select Case entity.Key
						Case "FILE" : ws.DocumentServiceExtensions.UpdateFileLifeCycleStates({ws.DocumentService.GetFileById(entity.Value).MasterId}, {state.Id}, "Changed by the host example")
						Case "ITEM" : ws.ItemService.UpdateItemLifeCycleStates({ws.ItemService.GetItemsByIds({entity.Value}).First().MasterId}, {state.Id}, "Changed by the host example")
						Case Else : ws.CustomEntityService.UpdateCustomEntityLifeCycleStates({entity.Value}, {state.Id}, "Changed by the host example")
					End Select
					Console.WriteLine($"{args(2)} is now {state.DispName}")
				Case "queue"
					Dim entity = Resolve(ws, args(3))
					' Each job carries EntityClassId and EntityId from Resolve, then each extra
					' argument. The value is everything after the first '=', so "Path=a=b" gives
					' name Path and value "a=b"; an argument without '=' gives IndexOf -1, so "X"
					' becomes name X and value X.
					Dim parameters = {New JobParam With {.Name = "EntityClassId", .Val = entity.Key}, New JobParam With {.Name = "EntityId", .Val = entity.Value.ToString()}}.
						Concat(args.Skip(4).Select(Function(x) New JobParam With {.Name = x.Split("="c)(0), .Val = x.Substring(x.IndexOf("="c) + 1)}))
					' The job gets priority 10 and a description of the job type and the entity as
					' typed.
					Dim job = ws.JobService.AddJob(args(2), $"{args(2)}: {args(3)}", parameters.ToArray(), 10)
					Console.WriteLine($"job {job.Id} {job.Typ} queued")
				Case "jobs"
					' These three verbs return their own exit codes instead of the 0 below.
					Return RunJobs(connection)
				Case "explorer"
					Return RunExplorerCommand(connection, args(2), args.Skip(3))
				Case "inventor"
					Return RunInventor(connection, args(2))
				Case Else
					Console.WriteLine(Usage)
					Return 1
			End Select
			Return 0
		Catch ex As Exception
			Console.WriteLine($"failed: {ex.Message}")
			If Environment.GetEnvironmentVariable("HOST_DEBUG") IsNot Nothing Then Console.WriteLine(ex.ToString())
			Return 2
		End Try
	End Function

	''' <summary>
	''' This machine: the store of the server "localhost" lies in the folder given, and the program's
	''' local files (configuration mirror, job list, work-folder states, work folder) beside it, where
	''' on Windows they lie under C:\ProgramData.
	''' </summary>
	Public Sub UseStore(storeFolder As String)
		Directory.CreateDirectory(storeFolder)
		Environment.SetEnvironmentVariable("PDM_STORE", storeFolder)
		Environment.SetEnvironmentVariable("PDM_WORKING_FOLDER", Path.Combine(storeFolder, "WorkingFolder"))
		' Making the store folder the current directory is what makes the add and option verbs
		' read local files relative to it.
		Environment.CurrentDirectory = storeFolder
		Dim programData = Path.Combine(storeFolder, "ProgramData")
		' The file names come from the configuration service's storage keys; only the folder they
		' lie in moves under ProgramData beside the store.
		iToolsConfigurationService.iToolsLocalConfigurationPath = Path.Combine(programData, "Configuration", iToolsConfigurationService.iToolsConfigurationVaultStorageKey)
		iToolsConfigurationService.iToolsJobsPath = Path.Combine(programData, "Configuration", iToolsConfigurationService.iToolsJobsStorageKey)
		iToolsConfigurationService.iToolsWorkfolderSynchronizationStatesPath = Path.Combine(programData, "Configuration", iToolsConfigurationService.iToolsWorkfolderSynchronizationStatesStorageKey)
		iToolsConfigurationService.ExtensionsPath = Path.Combine(programData, "Extensions")
		Zalnomex.Common.Vault.Services.ConfigurationService.ErrorCodesPath = Path.Combine(programData, "ErrorCodes", "Vault error-codes.txt")
	End Sub

	Public Function LogOn() As Connection
		Dim result = VDF.Vault.Library.ConnectionManager.LogIn("localhost", "Vault", "Administrator", String.Empty)
		' A failed log-in becomes an exception, which Main reports with exit code 2.
		If Not result.Success Then Throw New Exception(result.ErrorMessage)
		Return result.Connection
	End Function

	''' <summary>The administrator's settings the Inventor jobs need: an enforced working folder and project file.</summary>
	Public Sub UseProjectFile(ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager, projectFilePath As String)
		ws.DocumentService.SetEnforceWorkingFolder(True)
		' The required working folder is the one UseStore put in PDM_WORKING_FOLDER, so UseStore
		' must have run before this.
		ws.DocumentService.SetRequiredWorkingFolderLocation(Environment.GetEnvironmentVariable("PDM_WORKING_FOLDER"))
		ws.DocumentService.SetEnforceInventorProjectFile(True)
		ws.DocumentService.SetInventorProjectFileLocation(projectFilePath)
	End Sub

	''' <summary>Assigns a new item (number from the default item scheme, title from the file name) to a file.</summary>
	Public Function AssignItem(ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager, file As Autodesk.Connectivity.WebServices.File) As Item
		' Number, title and file link are set on the new item before UpdateAndCommitItems, whose
		' first result is the item returned.
		Dim item = ws.ItemService.AddItemRevision(0)
		Dim restrictions As ProductRestric() = Nothing
		' The number comes from the activated ITEM scheme marked as default, with no field values
		' and no product restrictions; First throws when no scheme is marked default.
		item.ItemNum = ws.ItemService.AddItemNumbers({item.MasterId}, {ws.NumberingService.GetNumberingSchemes("ITEM", NumSchmType.Activated).First(Function(x) x.IsDflt).SchmID}, {New StringArray()}, restrictions).First().ItemNum1
		item.Title = Path.GetFileNameWithoutExtension(file.Name)
		ws.ItemService.AddFileLinks(item.Id, {file.Id}, ItemFileLnkTypOpt.Primary)
		Return ws.ItemService.UpdateAndCommitItems({item}).First()
	End Function

	''' <summary>The entity class and the id of an entity named on the command line.</summary>
	Function Resolve(ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager, name As String) As KeyValuePair(Of String, Long)
		' For "item:100" this gives "100"; for a name without ':' IndexOf gives -1, so the value
		' is the whole name.
		Dim value = name.Substring(name.IndexOf(":"c) + 1)
		' The first matching prefix wins; a name with none of them falls through to the vault-path
		' lookup below.
		Select Case True
			Case name.StartsWith("item:")
				Return New KeyValuePair(Of String, Long)("ITEM", ws.ItemService.GetLatestItemByItemNumber(value).Id)
			Case name.StartsWith("co:")
				Dim bookmark As String = Nothing, status As SrchStatus = Nothing
				' All change orders are listed with no search conditions and matched on their
				' number exactly; the bookmark and status outputs are not read.
				Return New KeyValuePair(Of String, Long)("CO", ws.ChangeOrderService.FindChangeOrdersBySearchConditions(Nothing, Nothing, bookmark, status).First(Function(x) x.Num = value).Id)
			Case name.StartsWith("custent:")
				Dim bookmark As String = Nothing, status As SrchStatus = Nothing
				Return New KeyValuePair(Of String, Long)("CUSTENT", ws.CustomEntityService.FindCustomEntitiesBySearchConditions(Nothing, Nothing, bookmark, status).First(Function(x) x.Name = value).Id)
		End Select
		Dim file = ws.DocumentService.FindLatestFilesByPaths({name}).FirstOrDefault()
		' A file id above zero marks a found file; otherwise the name is looked up as a folder,
		' and GetFolderByPath decides what happens for a path that is neither.
		If file IsNot Nothing AndAlso file.Id > 0 Then Return New KeyValuePair(Of String, Long)("FILE", file.Id)
		Return New KeyValuePair(Of String, Long)("FLDR", ws.DocumentService.GetFolderByPath(name).Id)
	End Function

	''' <summary>
	''' The job processor: hands each queued job of a type the handler can process to it, and records
	''' the outcome on the job (a failure with its message).
	''' </summary>
	Function RunJobs(connection As Connection) As Integer
		' A new handler per run, so the extensions' job entries are created each time the jobs
		' verb runs.
		Dim handler As IJobHandler = New LoaderJobProcessor()
		Dim services As New JobProcessorServices(connection)
		Dim ws = connection.WebServiceManager
		' Jobs are reserved one at a time until ReserveNextJob gives Nothing; each reserved job is
		' recorded as a success or a failure before the next one is reserved.
		Dim job = ws.JobService.ReserveNextJob(Nothing)
		While job IsNot Nothing
			If Not handler.CanProcess(job.Typ) Then
				' A job of a type no entry supports is failed at once.
				ws.JobService.UpdateJobFailure(job.Id, $"No handler for {job.Typ}")
				Console.WriteLine($"job {job.Id} {job.Typ}: no handler")
			Else
				Try
					' ToDictionary throws on a repeated parameter name, for example two Path=...
					' arguments given to queue; the catch below then records the job as failed.
					Dim parameters = job.ParamArray.ToDictionary(Function(x) x.Name, Function(x) x.Val)
					' Execute throws when the entry recorded an exception, so a failing job
					' reaches the catch below with the entry's message.
					Dim outcome = handler.Execute(services, New JobProcessorJob(job.Id, connection.Vault, job.Typ, job.Descr, parameters, job.Priority))
					If outcome = JobOutcome.Success Then
						ws.JobService.UpdateJobSuccess(job.Id)
					Else
						' A non-success outcome is recorded with its enum name as the failure
						' message.
						ws.JobService.UpdateJobFailure(job.Id, outcome.ToString())
					End If
					Console.WriteLine($"job {job.Id} {job.Typ}: {outcome}")
				Catch ex As Exception
					ws.JobService.UpdateJobFailure(job.Id, ex.Message)
					Console.WriteLine($"job {job.Id} {job.Typ}: Failure: {ex.Message}")
					If Environment.GetEnvironmentVariable("HOST_DEBUG") IsNot Nothing Then Console.WriteLine(ex.ToString())
				End Try
			End If
			job = ws.JobService.ReserveNextJob(Nothing)
		End While
		Return 0
	End Function

	''' <summary>The explorer: starts the extension, logs on and runs a command on a selection.</summary>
	Function RunExplorerCommand(connection As Connection, commandId As String, selection As IEnumerable(Of String)) As Integer
		Dim application As New ExplorerApplication(connection)
		Dim explorer As IExplorerExtension = New LoaderExplorer()
		' OnStartup comes before OnLogOn; OnShutdown follows only once a command has run.
		explorer.OnStartup(application)
		explorer.OnLogOn(application)
		For Each site In explorer.CommandSites()
			Console.WriteLine($"site {site.Id} at {site.Location}: {String.Join(", ", site.Commands.Select(Function(x) x.Id))}")
		Next
		For Each detailTab In explorer.DetailTabs()
			Console.WriteLine($"tab {detailTab.Id} for {detailTab.SelectionType}")
		Next
		For Each hidden In explorer.HiddenCommands()
			Console.WriteLine($"hidden {hidden}")
		Next
		' The command is searched by id across all command sites, and the first match runs.
		Dim command = explorer.CommandSites().SelectMany(Function(x) x.Commands).FirstOrDefault(Function(x) x.Id = commandId)
		If command Is Nothing Then
			Console.WriteLine($"no command {commandId}")
			Return 1
		End If
		' Each ENTITY argument becomes a selection through ToSelection, so a name that resolves to
		' nothing throws before the command runs.
		Dim context As New CommandContext(selection.Select(Function(x) ToSelection(connection.WebServiceManager, x)))
		command.OnExecute(context)
		Console.WriteLine($"{commandId} executed")
		' A command that asks the explorer to navigate sets GoToLocation; here the target is
		' printed.
		If context.GoToLocation IsNot Nothing Then Console.WriteLine($"go to {context.GoToLocation.TypeId} {context.GoToLocation.Path}")
		explorer.OnShutdown(application)
		Return 0
	End Function

	''' <summary>
	''' Inventor: opens the working copy of a vault file (downloaded when the vault holds the file) in a new
	''' application, activates the add-in through its site, lists the commands on the ribbons' quick-access
	''' bars and runs Edit Properties on the open document.
	''' </summary>
	Function RunInventor(connection As Connection, vaultPath As String) As Integer
		' The vault connection of the user logged on, as the PDM system's own add-in holds it in Inventor.
		Dim vault As New Zalnomex.Common.Vault.Services.VaultExplorer.VaultService(connection)
		Dim file = connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({vaultPath}).First()
		' When the vault holds no file at that path the id is not above zero and nothing is
		' downloaded, so the working copy must already lie in the work folder.
		If file.Id > 0 Then vault.DownloadFile(New VDF.Vault.Currency.Entities.FileIteration(connection, file))
		Dim application As New Inventor.Application()
		' Substring(2) drops the leading "$/", so "$/Folder/A.ipt" opens Folder/A.ipt under the
		' work folder.
		application.Documents.Open(Path.Combine(vault.WorkFolder, vaultPath.Substring(2)))
		Dim addIn As Inventor.ApplicationAddInServer = New LoaderInventor()
		' The add-in is activated after the document is open, with True for a first-time load.
		addIn.Activate(New Inventor.ApplicationAddInSite(application), True)
		Dim definitions = application.CommandManager.ControlDefinitions
		For Each ribbon In application.UserInterfaceManager.Ribbons
			' Each quick-access control is looked up by internal name among the control
			' definitions and cast to a button definition to get its display name; the cast fails
			' for a control that is not a button.
			Console.WriteLine($"ribbon {ribbon.InternalName}: {String.Join(", ", ribbon.QuickAccessControls.Select(Function(x) DirectCast(definitions.Item(x.InternalName), Inventor.ButtonDefinition).DisplayName))}")
		Next
		' The add-in's Edit Properties button is run by its internal id on the document opened
		' above, before the add-in is deactivated.
		DirectCast(definitions.Item("iTools.EditPropertiesCommandId"), Inventor.ButtonDefinition).Execute()
		addIn.Deactivate()
		Return 0
	End Function

	''' <summary>An entity named on the command line as the explorer selects it: a file by its master id, an item by its version.</summary>
	Public Function ToSelection(ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager, name As String) As Selection
		Dim entity = Resolve(ws, name)
		Select Case entity.Key
			' A file's label is the part after the last '/', so "$/Folder/A.ipt" shows as "A.ipt".
			Case "FILE" : Return New Selection(ws.DocumentService.GetFileById(entity.Value).MasterId, name.Substring(name.LastIndexOf("/"c) + 1), SelectionTypeId.File)
			Case "FLDR" : Return New Selection(entity.Value, name, SelectionTypeId.Folder)
			' Labels drop their prefix by length: 5 characters for "item:", 3 for "co:" and 8 for
			' "custent:".
			Case "ITEM" : Return New Selection(entity.Value, name.Substring(5), SelectionTypeId.Item)
			Case "CO" : Return New Selection(entity.Value, name.Substring(3), SelectionTypeId.ChangeOrder)
			Case Else
				' A custom object's selection type is the name of its definition, found through
				' the definition id of the object.
				Dim definitionId = ws.CustomEntityService.GetCustomEntitiesByIds({entity.Value}).First().CustEntDefId
				Return New Selection(entity.Value, name.Substring(8), New SelectionTypeId(ws.CustomEntityService.GetAllCustomEntityDefinitions().First(Function(x) x.Id = definitionId).Name))
		End Select
	End Function

	''' <summary>The explorer as the extension sees it: the connection of the user logged on, its icon and its own commands.</summary>
	Class ExplorerApplication
		Implements IApplication

		Public Sub New(connection As Connection)
			Me.Connection = connection
		End Sub

		Public ReadOnly Property Connection As Connection Implements IApplication.Connection

		''' <summary>
		''' The system's application icon serves as the explorer's icon.
		''' </summary>
		Public ReadOnly Property Icon As Drawing.Icon = Drawing.SystemIcons.Application Implements IApplication.Icon

		''' <summary>
		''' A fixed list of the explorer's built-in command ids is reported to the extension.
		''' </summary>
		Public ReadOnly Property CommandIds As IEnumerable(Of String) = {"File.CheckIn", "File.CheckOut", "File.UndoCheckOut", "File.Delete", "File.Rename", "Folder.New", "Folder.Delete", "Item.Assign", "Item.Delete"} Implements IApplication.CommandIds
	End Class

	''' <summary>What the job processor hands a job handler: its connection and its CAD server.</summary>
	Class JobProcessorServices
		Implements IJobProcessorServices

		Public Sub New(connection As Connection)
			Me.Connection = connection
		End Sub

		Public ReadOnly Property Connection As Connection Implements IJobProcessorServices.Connection

		''' <summary>
		''' One InventorServer is created with each JobProcessorServices; RunJobs makes one per run
		''' and hands it to every job in it.
		''' </summary>
		Public ReadOnly Property InventorObject As Object = New Inventor.InventorServer() Implements IJobProcessorServices.InventorObject
	End Class

End Module
