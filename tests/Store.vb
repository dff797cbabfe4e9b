Imports System.Collections.ObjectModel
Imports System.IO
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Xunit
Imports Zalnomex.Extension.iTools.Models

' The tests share the process-wide state of the program (its services' instances, the stand-in store
' of the environment), so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A new stand-in store for one test, set up as the host example does: the server's store and this
''' machine's local files in one new folder, and the connection of the logged-on administrator.
''' </summary>
Public Class Store

	Public ReadOnly Property Folder As String = Path.Combine(Path.GetTempPath(), "zalnomex-" & Guid.NewGuid().ToString("N"))

	Public ReadOnly Property Connection As Connection

	Public Sub New()
		' The previous store's session ends first, so the program drops what it cached of that store (as on a log-out).
		Dim previous = Autodesk.DataManagement.Client.Framework.Vault.Library.ConnectionManager.Current
		If previous IsNot Nothing Then Autodesk.DataManagement.Client.Framework.Vault.Library.ConnectionManager.LogOut(previous)
		Host.Program.UseStore(Folder)
		Connection = Host.Program.LogOn()
		VaultService = New Zalnomex.Common.Vault.Services.VaultExplorer.VaultService(Connection)
		' The working folder of this store's machine; the program keeps the one it found first.
		Connection.WorkingFoldersManager.SetWorkingFolder("$", New FolderPathAbsolute(Path.Combine(Folder, "WorkingFolder")))
		VaultService.WorkFolder = String.Empty
	End Sub

	Public ReadOnly Property VaultService As Zalnomex.Common.Vault.Services.VaultExplorer.VaultService

	Public ReadOnly Property WebServices As Autodesk.Connectivity.WebServicesTools.WebServiceManager
		Get
			Return Connection.WebServiceManager
		End Get
	End Property

	''' <summary>Adds a file with the given text to a vault folder (made when missing) and gives its version.</summary>
	Public Function AddFile(vaultPath As String, Optional content As String = "content") As Autodesk.Connectivity.WebServices.File
		Dim local = Path.Combine(Folder, "upload", Path.GetFileName(vaultPath))
		Directory.CreateDirectory(Path.GetDirectoryName(local))
		IO.File.WriteAllText(local, content)
		Dim folderPath = vaultPath.Substring(0, vaultPath.LastIndexOf("/"c))
		Dim vaultFolder = WebServices.DocumentService.GetFolderRoot()
		For Each name In folderPath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries).Skip(1)
			Dim parent = vaultFolder
			vaultFolder = If(WebServices.DocumentService.GetFoldersByParentId(parent.Id, False).FirstOrDefault(Function(x) x.Name = name), WebServices.DocumentService.AddFolder(name, parent.Id, False))
		Next
		Dim added = Connection.FileManager.AddFile(Connection.FolderManager.GetFoldersByIds({vaultFolder.Id}).Values.First(), "test", Nothing, Nothing, FileClassification.None, False, New FilePathAbsolute(local))
		Return WebServices.DocumentService.GetFileById(added.EntityIterationId)
	End Function

	''' <summary>Moves a file to a state of its lifecycle, as a user does in the explorer.</summary>
	Public Function ChangeState(file As Autodesk.Connectivity.WebServices.File, stateName As String) As Autodesk.Connectivity.WebServices.File
		Dim state = WebServices.LifeCycleService.GetAllLifeCycleDefinitions().First(Function(x) x.Id = file.FileLfCyc.LfCycDefId).StateArray.First(Function(x) x.DispName = stateName)
		Return WebServices.DocumentServiceExtensions.UpdateFileLifeCycleStates({file.MasterId}, {state.Id}, "test").Single()
	End Function

	''' <summary>Moves an item to a state of its lifecycle, as a user does in the explorer.</summary>
	Public Function ChangeState(item As Item, stateName As String) As Item
		Dim state = WebServices.LifeCycleService.GetAllLifeCycleDefinitions().First(Function(x) x.Id = item.LfCyc.LfCycDefId).StateArray.First(Function(x) x.DispName = stateName)
		Return WebServices.ItemService.UpdateItemLifeCycleStates({item.MasterId}, {state.Id}, "test").Single()
	End Function

	''' <summary>Moves a custom object to a state of its lifecycle, as a user does in the explorer.</summary>
	Public Function ChangeState(customObject As CustEnt, stateName As String) As CustEnt
		Dim state = WebServices.LifeCycleService.GetAllLifeCycleDefinitions().First(Function(x) x.Id = customObject.LfCycDefId).StateArray.First(Function(x) x.DispName = stateName)
		Return WebServices.CustomEntityService.UpdateCustomEntityLifeCycleStates({customObject.Id}, {state.Id}, "test").Single()
	End Function

	''' <summary>The content of a file version.</summary>
	Public Function Download(file As Autodesk.Connectivity.WebServices.File) As Byte()
		Return WebServices.FilestoreService.DownloadFile(WebServices.DocumentService.GetDownloadTicketsByFileIds({file.Id}).Single())
	End Function

	''' <summary>Stores the profile, active, as the vault's iTools configuration.</summary>
	Public Sub Configure(profile As iToolsConfiguration)
		profile.IsActive = True
		Zalnomex.Common.Vault.Services.ConfigurationService.SaveVaultData(New ObservableCollection(Of iToolsConfiguration) From {profile}, Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurationVaultStorageKey)
	End Sub

	''' <summary>
	''' Queues a job for an entity as the host example does and runs the job processor. A job that
	''' succeeded leaves the queue: the result is Nothing then, else the failed job with its message.
	''' </summary>
	Public Function RunJob(jobType As String, entity As String, ParamArray parameters As String()) As Job
		Dim queued = WebServices.JobService.AddJob(jobType, jobType, {New JobParam With {.Name = "EntityClassId", .Val = Host.Program.Resolve(WebServices, entity).Key},
																	  New JobParam With {.Name = "EntityId", .Val = Host.Program.Resolve(WebServices, entity).Value.ToString()}}.
																	  Concat(parameters.Select(Function(x) New JobParam With {.Name = x.Split("="c)(0), .Val = x.Substring(x.IndexOf("="c) + 1)})).ToArray(), 10)
		Host.Program.RunJobs(Connection)
		Return WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).FirstOrDefault(Function(x) x.Id = queued.Id)
	End Function

End Class
