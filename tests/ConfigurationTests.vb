Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.ViewModels
Imports VaultConfigurationService = Zalnomex.Common.Vault.Services.ConfigurationService
Imports iToolsConfigurationService = Zalnomex.Extension.iTools.Services.ConfigurationService

''' <summary>
''' The configuration and licence jobs, and the Inventor add-in's command. The configuration jobs run
''' from the view models behind the configuration windows (WPF views can't be created here); where the
''' code asks the user for a file, the test answers the file dialog.
''' </summary>
Public Class ConfigurationTests

	''' <summary>
	''' Selects a profile in the editor's list as a click does. The selection's setter also binds the
	''' section editors of the view, which can't be created here, so only the selection is set.
	''' </summary>
	Private Shared Sub SelectProfile(editor As iToolsConfigurationControlViewModel, profile As iToolsConfiguration)
		GetType(iToolsConfigurationControlViewModel).GetProperty("_selectedConfiguration", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(editor, profile)
	End Sub

	''' <summary>
	''' Answers the next file dialog the code opens as a user does: types the file name and presses
	''' Save or Open.
	''' </summary>
	Private Shared Sub AnswerFileDialog(fileName As String)
		' The dialog leaves no Windows Forms context on the test's thread for the tests after it.
		WindowsFormsSynchronizationContext.AutoInstall = False
		' Mono's file dialog hangs when the folder it last used, kept in this file, is gone.
		Dim settings = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "mwf_config")
		If IO.File.Exists(settings) Then IO.File.Delete(settings)
		Dim timer As New Timer With {.Interval = 100}
		AddHandler timer.Tick, Sub()
								   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Controls.OfType(Of ComboBox)().Any(Function(y) y.DropDownStyle = ComboBoxStyle.DropDown))
								   If dialog Is Nothing Then Return
								   timer.Dispose()
								   dialog.Controls.OfType(Of ComboBox)().First(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
								   dialog.Controls.OfType(Of Button)().First(Function(x) x.Text = "Save" OrElse x.Text = "Open").PerformClick()
							   End Sub
		timer.Start()
	End Sub

	''' <summary>Answers the next message box the code shows as a user does (the WPF stand-in keeps the answers a test gives).</summary>
	Private Shared Sub AnswerMessageBox(answer As System.Windows.MessageBoxResult)
		Dim answers As Object = GetType(System.Windows.MessageBox).GetField("Answers").GetValue(Nothing)
		answers.Enqueue(answer)
	End Sub

	''' <summary>The configurations stored in the vault option.</summary>
	Private Shared Function StoredProfiles() As ObservableCollection(Of iToolsConfiguration)
		Return VaultConfigurationService.GetVaultData(Of ObservableCollection(Of iToolsConfiguration))(iToolsConfigurationService.iToolsConfigurationVaultStorageKey)
	End Function

	''' <summary>The job types saved in this machine's iTools.Jobs file.</summary>
	Private Shared Function SavedJobTypes() As List(Of JobNameBase)
		Return Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of List(Of JobNameBase))(iToolsConfigurationService.iToolsJobsPath)
	End Function

	<Fact>
	Public Sub SavingStoresTheProfilesWithTheSelectedOneActiveAndCreatesTheMissingScheduledJobs()
		Dim store As New Store()
		VaultConfigurationService.JobsScheduled = Nothing
		store.WebServices.JobService.AddScheduledJob("Scheduled.Job.Purge", "Scheduled.Job.Purge", {}, 100, DateTime.Now, 10)
		For Each job In VaultConfigurationService.GetNewJobsScheduledList()
			VaultConfigurationService.JobsScheduled.Add(job)
		Next
		Dim editor As New iToolsConfigurationControlViewModel()
		editor.Configurations.Add(New iToolsConfiguration("First"))
		editor.Configurations.Add(New iToolsConfiguration("Second"))
		SelectProfile(editor, editor.Configurations(1))

		editor.SaveConfigurationsCommand.Execute(Nothing)

		Assert.Equal({"First False", "Second True"}, StoredProfiles().Select(Function(x) $"{x.Name} {x.IsActive}"))
		Assert.Equal("Second", Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of iToolsConfiguration))(iToolsConfigurationService.iToolsLocalConfigurationPath).Single(Function(x) x.IsActive).Name)
		Assert.Equal({"Scheduled.Job.Purge", "Scheduled.Job.Route"}, store.WebServices.JobService.GetScheduledJobs().Select(Function(x) x.JobTyp).OrderBy(Function(x) x))
		Assert.Equal(2, VaultConfigurationService.GetVaultData(Of List(Of JobScheduledBase))(VaultConfigurationService.JobsScheduledConfigurationVaultStorageKey).Where(Function(x) x.IsReadOnly).Count())
		Assert.Contains("Inventor.Create.pdf", SavedJobTypes().Select(Function(x) x.Name))
		' The session's caches, which the save filled, go with this store.
		iToolsConfigurationService.iToolsConfigurations = Nothing
		VaultConfigurationService.JobsScheduled = Nothing
	End Sub

	<Fact>
	Public Sub ExportWritesTheProfilesToTheFileChosen()
		Dim store As New Store()
		Dim editor As New iToolsConfigurationControlViewModel()
		editor.Configurations.Add(New iToolsConfiguration("Exported"))
		Dim file = Path.Combine(store.Folder, "export.json")

		AnswerFileDialog(file)
		editor.ExportConfigurationsCommand.Execute(Nothing)

		Assert.Equal("Exported", Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of List(Of iToolsConfiguration))(file).Single().Name)
	End Sub

	<Fact>
	Public Sub ImportReplacesTheProfilesInTheEditorOnly()
		Dim store As New Store()
		Dim file = Path.Combine(store.Folder, "import.json")
		Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString({New iToolsConfiguration("Imported")}, file)
		Dim editor As New iToolsConfigurationControlViewModel()
		editor.Configurations.Add(New iToolsConfiguration("Before"))

		AnswerFileDialog(file)
		editor.ImportConfigurationsCommand.Execute(Nothing)

		Assert.Equal("Imported", editor.Configurations.Single().Name)
		Assert.Null(StoredProfiles())
	End Sub

	<Fact>
	Public Sub PreviousVersionsStoredInTheVaultAreOfferedForImport()
		Dim store As New Store()
		VaultConfigurationService.SaveVaultData({New iToolsConfiguration("Old")}, iToolsConfigurationService.iToolsConfigurationVaultStorageBaseKey & "2021")

		Dim offered = New iToolsConfigurationImportControlViewModel(Nothing).Configurations

		Assert.Equal("2021 Old", offered.Select(Function(x) $"{x.Name} {x.Configurations.Single().Name}").Single())
	End Sub

	<Fact>
	Public Sub DeletingAllScheduledJobsEmptiesTheServerAndTheStoredList()
		Dim store As New Store()
		store.WebServices.JobService.AddScheduledJob("Scheduled.Job.Purge", "Scheduled.Job.Purge", {}, 100, DateTime.Now, 10)
		store.WebServices.JobService.AddScheduledJob("Other.Job", "Other.Job", {}, 100, DateTime.Now, 10)
		VaultConfigurationService.SaveVaultData({New JobScheduledJobPurge()}, VaultConfigurationService.JobsScheduledConfigurationVaultStorageKey)

		Call New iToolsConfigurationControlViewModel().DeleteAllScheduledJobs()

		Assert.Empty(store.WebServices.JobService.GetScheduledJobs())
		Assert.Null(VaultConfigurationService.GetVaultData(Of List(Of JobScheduledBase))(VaultConfigurationService.JobsScheduledConfigurationVaultStorageKey))
	End Sub

	<Fact>
	Public Sub RawModeSavesTheStoredConfigurationToTheFileChosen()
		Dim store As New Store()
		store.Configure(New iToolsConfiguration("Stored"))
		Dim file = Path.Combine(store.Folder, "raw.json")

		AnswerFileDialog(file)
		Call New iToolsConfigurationRawModeWindowViewModel().SaveConfigurationToDiscCommand.Execute(Nothing)

		Assert.Equal("Stored", Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of List(Of iToolsConfiguration))(file).Single().Name)
	End Sub

	<Fact>
	Public Sub RawModeUploadsTheFileChosenToTheVault()
		Dim store As New Store()
		store.Configure(New iToolsConfiguration("Stored"))
		Dim file = Path.Combine(store.Folder, "upload.json")
		Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString({New iToolsConfiguration("Uploaded")}, file)

		AnswerFileDialog(file)
		Call New iToolsConfigurationRawModeWindowViewModel().UploadConfigurationToVaultCommand.Execute(Nothing)

		Assert.Equal("Uploaded", StoredProfiles().Single().Name)
	End Sub

	<Fact>
	Public Sub RawModeClearsTheStoredConfiguration()
		Dim store As New Store()
		store.Configure(New iToolsConfiguration("Stored"))

		AnswerMessageBox(System.Windows.MessageBoxResult.Yes)
		Call New iToolsConfigurationRawModeWindowViewModel().ClearConfigurationCommand.Execute(Nothing)

		Assert.Equal(String.Empty, store.WebServices.KnowledgeVaultService.GetVaultOption(iToolsConfigurationService.iToolsConfigurationVaultStorageKey))
	End Sub

	<Fact>
	Public Sub AJobTypeSwitchedOffIsSavedInactive()
		Dim store As New Store()
		Dim jobType = New iToolsManageJobsConfigurationControlViewModel().Jobs.Single(Function(x) x.Name = "Word.Create.pdf")
		jobType.IsActive = False
		Try
			iToolsConfigurationService.SaveJobs()

			Assert.False(SavedJobTypes().Single(Function(x) x.Name = "Word.Create.pdf").IsActive)
			Assert.True(SavedJobTypes().Single(Function(x) x.Name = "Excel.Create.pdf").IsActive)
		Finally
			' The job types are kept for the whole process, as in the job processor.
			jobType.IsActive = True
		End Try
	End Sub

	<Fact>
	Public Sub RemovingAPathSchemeItemRemovesTheSelectedOne()
		Dim store As New Store()
		Dim scheme As New PathSchemeBase("Scheme")
		For Each letter In {"a", "b", "c"}
			scheme.SchemeItems.Add(New PathSchemeItemStatic() With {.StaticText = letter})
		Next
		Dim editor As New Zalnomex.Common.Vault.ViewModels.PathSchemeConfigurationControlViewModel() With {.PathSchemes = New ObservableCollection(Of PathSchemeBase)({scheme})}
		' The selection's setter also builds the item's editors (WPF views), so only the selection is set.
		GetType(Zalnomex.Common.Vault.ViewModels.PathSchemeConfigurationControlViewModel).GetProperty("_selectedPathSchemeItem", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(editor, scheme.SchemeItems(1))

		editor.RemovePathSchemeItemCommand.Execute(Nothing)

		Assert.Equal({"a", "c"}, scheme.SchemeItems.Select(Function(x) CStr(x.StaticText)))
	End Sub

	<Fact>
	Public Sub RulesWithoutAValueCanBeEditedInTheSetPropertiesEditor()
		Dim store As New Store()
		Dim editor As New Zalnomex.Common.Vault.ViewModels.SetPropertiesConfigurationControlViewModel(Nothing)

		editor.SetProperties = New ObservableCollection(Of SetProperty)({New SetProperty(), New SetProperty()})

		Assert.Equal(2, editor.SetProperties.Count)
		Assert.DoesNotContain(Nothing, editor.PropertyValues)
	End Sub

	<Fact>
	Public Sub LicenceInformationReportsThatThereIsNoLicence()
		Assert.False(LicenseService.ValidateLicense())
		Dim output As New StringWriter()
		Dim standardOutput = Console.Out
		Console.SetOut(output)
		Try
			Call New iToolsAboutWindowViewModel().LicenseInformationCommand.Execute(Nothing)
		Finally
			Console.SetOut(standardOutput)
		End Try

		Assert.Contains("ITOOLS_VAULT, product 150): no licence present", output.ToString())
	End Sub

	<Fact>
	Public Sub TheInventorAddInPutsEditPropertiesOnTheDocumentRibbonsAndItReachesTheDataCard()
		Dim store As New Store()
		store.AddFile("$/Designs/Part.ipt")
		Dim output As New StringWriter(), errors As New StringWriter()
		Dim standardOutput = Console.Out, standardError = Console.Error
		Console.SetOut(output)
		Console.SetError(errors)
		Try
			' As Inventor does: the add-in activated through its site, then the command run on the open document.
			Host.Program.RunInventor(store.Connection, "$/Designs/Part.ipt")
		Finally
			Console.SetOut(standardOutput)
			Console.SetError(standardError)
		End Try

		For Each ribbon In {"Part", "Assembly", "Drawing", "Presentation"}
			Assert.Contains($"ribbon {ribbon}: Edit Properties", output.ToString())
		Next
		' The data card window is a WPF view, which can't be created here.
		Assert.Contains("Error: WPF views can't be shown here", errors.ToString())
	End Sub

End Class
