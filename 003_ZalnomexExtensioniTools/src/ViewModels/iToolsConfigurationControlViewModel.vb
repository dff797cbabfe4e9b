' Backs the iTools configuration editor. It holds a list of named iToolsConfiguration objects and
' tracks which one is selected. On each non-null selection it hands that configuration's section
' collections to the child view models of the main control, so the child controls edit the same
' configuration. The constructor reuses the configurations cached in the iTools
' ConfigurationService or asks the user to name a first one, then disables the control unless the
' user holds both the SetVaultOption and GetVaultOption permissions. Saving stamps versions, marks
' the selected entry active, writes to the Vault and to a local JSON file, refreshes the cache and
' saves jobs.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' Configuration Control ViewModel
    ''' </summary>
    ''' <seealso cref="INotifyPropertyChanged" />
    Public Class iToolsConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        ''' <summary>
        ''' The configurations
        ''' </summary>
        Public Property Configurations As ObservableCollection(Of iToolsConfiguration)

        ''' <summary>
        ''' The status
        ''' </summary>
        Public Property Status As String

        ''' <summary>
        ''' The save configurations command enabled
        ''' </summary>
        Public Property SaveConfigurationsCommandEnabled As Boolean

        ''' <summary>
        ''' The main control
        ''' </summary>
        Public Property MainControl As iToolsConfigurationControl

        ''' <summary>
        ''' The tab control is enabled
        ''' </summary>
        Public Property TabControlIsEnabled As Boolean

        ''' <summary>
        ''' Gets a value indicating whether this instance is professional.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if this instance is professional; otherwise, <c>false</c>.
        ''' </value>
        Public ReadOnly Property IsProfessional As Boolean
            Get
                ' Reads the flag from the VaultService singleton on each access; nothing is cached
                ' in this view model.
                Return VaultService.Instance.IsProfessional
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this instance is debug.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if this instance is debug; otherwise, <c>false</c>.
        ''' </value>
        Public ReadOnly Property IsDebug As Boolean
            Get
#If DEBUG Then
                ' Decided at compile time, so a Debug build always reports True and any other
                ' build reports False.
                Return True
#Else
                Return False
#End If
            End Get
        End Property

        ''' <summary>
        ''' The selected configuration
        ''' </summary>
        Private WithEvents _selectedConfiguration As iToolsConfiguration

        ''' <summary>
        ''' Gets or sets the selected configuration.
        ''' </summary>
        ''' <value>
        ''' The selected configuration.
        ''' </value>
        Public Property SelectedConfiguration As iToolsConfiguration
            Get
                Return _selectedConfiguration
            End Get
            Set(value As iToolsConfiguration)
                ' Shared Object.Equals is used, so assigning the current instance again, or
                ' Nothing when nothing is selected, returns early without re-pushing the sections
                ' to the child controls.
                If Equals(SelectedConfiguration, value) Then
                    Return
                End If
                _selectedConfiguration = value
                ' Tabs are usable only while a configuration is selected, so clearing the
                ' selection (for example after removing the last entry) disables them.
                TabControlIsEnabled = _selectedConfiguration IsNot Nothing
                If _selectedConfiguration IsNot Nothing Then
                    ' From here on, each section collection of the selected configuration is
                    ' handed to the matching child control's view model, which needs MainControl
                    ' to be set before any non-null selection is made.
                    MainControl.JobQueuerConfigurationControl.ViewModel.JobQueuerMenuContainers = _selectedConfiguration.JobQueuer.JobQueuerMenuContainers
                    ' The job processor containers are converted by ToJobProcessorsContainers and
                    ' written back into the configuration first, so the configuration and the
                    ' child control work on the converted list.
                    _selectedConfiguration.JobProcessor.JobProcessorContainers = Zalnomex.Common.Vault.Services.ConfigurationService.ToJobProcessorsContainers(_selectedConfiguration.JobProcessor.JobProcessorContainers)
                    MainControl.JobProcessorContainerConfigurationControl.ViewModel.JobProcessorContainers = _selectedConfiguration.JobProcessor.JobProcessorContainers
                    MainControl.UsesFilterMainConfigurationControl.ViewModel.UsesFilterMenuContainers = _selectedConfiguration.UsesFilter.UsesFilterMenuContainers
                    MainControl.AttachmentCollectorMainConfigurationControl.ViewModel.AttachmentCollectorMenuContainers = _selectedConfiguration.Attachment.AttachmentCollectorMenuContainers
                    MainControl.AttachmentValidatorConfigurationControl.ViewModel.AttachmentValidators = _selectedConfiguration.Attachment.AttachmentValidators
                    MainControl.WorkFolderSynchronizationConfigurationControl.ViewModel.Synchronizations = _selectedConfiguration.WorkFolder.Synchronizations
                    MainControl.iToolsGeneralConfigurationControl.ViewModel.Configuration = _selectedConfiguration.General
                    MainControl.QuickProjectMainConfigurationControl.ViewModel.QuickProjectMenuContainers = _selectedConfiguration.QuickProject.QuickProjectMenuContainers
                    MainControl.QuickNewConfigurationControl.ViewModel.QuickNewMenuContainers = _selectedConfiguration.QuickNew.QuickNewMenuContainers
                    MainControl.QuickProcessConfigurationControl.ViewModel.QuickProcessMenuContainers = _selectedConfiguration.QuickProcess.QuickProcessMenuContainers
                    MainControl.DataCardConfigurationControl.ViewModel.DataCards = _selectedConfiguration.DataCard.DataCards
                    MainControl.iToolsExtensionConfigurationControl.ViewModel.Extensions = _selectedConfiguration.Extension.Extensions
                    MainControl.LifeCycleChangeConfigurationControl.ViewModel.LifeCycleChangeActions = _selectedConfiguration.LifeCycleChangeBehavior.LifeCycleChangeActions
                    MainControl.VaultExplorerHiddenCommandsConfigurationControl.ViewModel.VaultExplorerHiddenCommands = _selectedConfiguration.CommandsConfiguration.VaultExplorerHiddenCommands
                    ' A hidden-command list with more than 100 entries is emptied as soon as its
                    ' configuration is selected, so such a list reaches the editor empty.
                    If MainControl.VaultExplorerHiddenCommandsConfigurationControl.ViewModel.VaultExplorerHiddenCommands.Count > 100 Then MainControl.VaultExplorerHiddenCommandsConfigurationControl.ViewModel.VaultExplorerHiddenCommands.Clear()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="iToolsConfigurationControlViewModel" /> class.
        ''' </summary>
        Public Sub New()
            ' Starts with an empty list and disabled tabs, so the parameterless form has no
            ' selection until one is assigned.
            Configurations = New ObservableCollection(Of iToolsConfiguration)
            TabControlIsEnabled = False
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="iToolsConfigurationControlViewModel" /> class.
        ''' </summary>
        ''' <param name="mainControl">The main control.</param>
        Public Sub New(mainControl As iToolsConfigurationControl)
            Me.New()
            Me.MainControl = mainControl
            Try
                ' When the control unloads, the shared cache is set to Nothing, so the next editor
                ' instance falls back to the naming prompt below.
                AddHandler Me.MainControl.Unloaded, Sub() Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations = Nothing
                ' A non-empty cache is reused as the live list, and the entry flagged IsActive is
                ' selected. If none is flagged, FirstOrDefault yields Nothing and the tabs stay
                ' disabled.
                If Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations IsNot Nothing AndAlso Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations.Any Then
                    Configurations = Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations
                    SelectedConfiguration = Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations.FirstOrDefault(Function(x) x.IsActive)
                Else
                    ' Prompts for a name; if the user cancels, the list stays empty and nothing is
                    ' selected, so the tabs remain disabled.
                    AddConfiguration()
                    If Configurations IsNot Nothing AndAlso Configurations.Any Then
                        ' The only entry just created is flagged active and selected, which fills
                        ' the child controls.
                        Configurations.First.IsActive = True
                        SelectedConfiguration = Configurations.First
                    End If
                End If
                ' Both permissions are queried together and every result must be True. If either
                ' is missing, a message is shown and the whole main control is disabled rather
                ' than hidden.
                If DirectCast(Zalnomex.Common.Vault.Services.VaultExplorer.VaultService.Instance, VaultService).HasKnowledgeVaultServiceRolePermissions({"SetVaultOption", "GetVaultOption"}).All(Function(x) x = True) = False Then
                    MessageBox.Show(String.Format("Loged in user missing sufficient rights {0},{1}, configuration not available", "SetVaultOption", "GetVaultOption"), "Insufficient rights", MessageBoxButton.OK, MessageBoxImage.Stop)
                    Me.MainControl.IsEnabled = False
                End If
            Catch ex As Exception
                ' Any failure during setup is reported in a message box, and the constructor still
                ' completes with whatever state was reached.
                ProcessService.ShowErrorMessagebox(ex.Message.ToErrorDescription)
            End Try
        End Sub

#End Region

#Region "Commands"

        Private _addConfigurationCommand As RelayCommand

        ''' <summary>
        ''' Gets the add configuration command.
        ''' </summary>
        ''' <value>
        ''' The add configuration command.
        ''' </value>
        Public ReadOnly Property AddConfigurationCommand As RelayCommand
            Get
                ' The command is built on first access. While the field is Nothing, a new
                ' RelayCommand is passed with the field to ProcessService.AssignCommand, and that
                ' result is returned.
                Return If(_addConfigurationCommand, ProcessService.AssignCommand(_addConfigurationCommand, New RelayCommand(AddressOf AddConfiguration)))
            End Get
        End Property

        ''' <summary>
        ''' Adds the configuration.
        ''' </summary>
        Private Sub AddConfiguration()
            ' The dialog returns a pair: Item1 is the dialog result and Item2 is the entered text.
            Dim configurationName = DialogService.GetStringFromUser("Enter name", Nothing)
            If configurationName.Item1 = DialogResult.Ok Then
                ' The new configuration is appended but not selected, so the tabs keep showing the
                ' current selection.
                Dim configuration = New iToolsConfiguration(configurationName.Item2)
                Configurations.Add(configuration)
            End If
        End Sub

        Private _removeConfigurationCommand As RelayCommand

        ''' <summary>
        ''' Gets the remove configuration command.
        ''' </summary>
        ''' <value>
        ''' The remove configuration command.
        ''' </value>
        Public ReadOnly Property RemoveConfigurationCommand As RelayCommand
            Get
                Return If(_removeConfigurationCommand, ProcessService.AssignCommand(_removeConfigurationCommand, New RelayCommand(AddressOf RemoveConfiguration)))
            End Get
        End Property

        ''' <summary>
        ''' Removes the configuration.
        ''' </summary>
        Private Sub RemoveConfiguration()
            ' With nothing selected there is nothing to remove, so the command does nothing.
            If SelectedConfiguration Is Nothing Then Return
            Configurations.Remove(SelectedConfiguration)
            ' Selects the first remaining entry. If the list is now empty this yields Nothing, and
            ' the setter disables the tabs.
            SelectedConfiguration = Configurations.FirstOrDefault
        End Sub

        Private _saveConfigurationsCommand As RelayCommand

        ''' <summary>
        ''' Gets the save configurations command.
        ''' </summary>
        ''' <value>
        ''' The save configurations command.
        ''' </value>
        Public ReadOnly Property SaveConfigurationsCommand As RelayCommand
            Get
                Return If(_saveConfigurationsCommand, ProcessService.AssignCommand(_saveConfigurationsCommand, New RelayCommand(AddressOf SaveConfigurations)))
            End Get
        End Property

        ''' <summary>
        ''' Saves the configurations.
        ''' </summary>
        Private Sub SaveConfigurations()
            Try
                For Each configuration As iToolsConfiguration In Configurations
                    ' Every configuration is stamped with the file version of the executing
                    ' assembly, whatever version it was loaded with.
                    configuration.Version = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion
                    ' Only the selected entry ends up active. For example, with configurations A,
                    ' B and C and B selected, B gets True and A and C get False; with no selection
                    ' all three get False.
                    configuration.IsActive = SelectedConfiguration IsNot Nothing AndAlso SelectedConfiguration.Equals(configuration)
                Next
                ' The list is stored twice, in the Vault under the iTools storage key and as JSON
                ' at the local configuration path. If a later step throws, the earlier writes are
                ' still in place.
                Zalnomex.Common.Vault.Services.ConfigurationService.SaveVaultData(Configurations, Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurationVaultStorageKey)
                Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(Configurations, Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsLocalConfigurationPath)
                ' Updating the cache lets code that reads the iTools ConfigurationService see the
                ' saved list until the control unloads and clears it.
                Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurations = Configurations
                Zalnomex.Common.Vault.Services.ConfigurationService.SaveScheduledJobs()
                Zalnomex.Extension.iTools.Services.ConfigurationService.SaveJobs()
                ' A background worker shows a short confirmation: Status is set, held for about
                ' 1.2 seconds, then cleared, without blocking the UI thread.
                Dim bg = New BackgroundWorker
                AddHandler bg.DoWork, Sub()
                                          Status = "Configurations saved.."
                                          Thread.Sleep(1200)
                                          Status = String.Empty
                                      End Sub
                bg.RunWorkerAsync()
            Catch ex As Exception
                ' Any exception from the stamping, saving or job steps ends the save and is shown
                ' as an error description.
                ProcessService.ShowErrorMessagebox(ex.Message.ToErrorDescription)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the scheduled jobs.
        ''' </summary>
        Public Sub DeleteAllScheduledJobs()
            ' Fetches every scheduled job from the Vault job service and deletes each by its Id,
            ' skipping null entries. Exceptions are not caught here.
            Dim scheduledJobs() As SchedJob = VaultService.Instance.Connection.WebServiceManager.JobService.GetScheduledJobs
            For Each scheduledJob As SchedJob In scheduledJobs
                If scheduledJob Is Nothing Then Continue For
                VaultService.Instance.Connection.WebServiceManager.JobService.DeleteScheduledJob(scheduledJob.Id)
            Next
            ' Saving Nothing under the scheduled-jobs storage key clears the stored scheduled-job
            ' data after the jobs themselves are deleted.
            Zalnomex.Common.Vault.Services.ConfigurationService.SaveVaultData(Nothing, Zalnomex.Common.Vault.Services.ConfigurationService.JobsScheduledConfigurationVaultStorageKey)
        End Sub

        Private _importConfigurationsCommand As RelayCommand

        ''' <summary>
        ''' Gets the import configurations command.
        ''' </summary>
        ''' <value>
        ''' The import configurations command.
        ''' </value>
        Public ReadOnly Property ImportConfigurationsCommand As RelayCommand
            Get
                Return If(_importConfigurationsCommand, ProcessService.AssignCommand(_importConfigurationsCommand, New RelayCommand(AddressOf ImportConfigurations)))
            End Get
        End Property

        ''' <summary>
        ''' Imports the configurations.
        ''' </summary>
        Private Sub ImportConfigurations()
            ' No path is passed, so the common ConfigurationService decides where the JSON is read
            ' from. A Nothing result leaves the current list untouched.
            Dim importedConfigurations As ObservableCollection(Of iToolsConfiguration) = Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of iToolsConfiguration))()
            If importedConfigurations IsNot Nothing Then
                ' Only the list is replaced. SelectedConfiguration and the child controls keep the
                ' previously selected object.
                Configurations = importedConfigurations
            End If
        End Sub

        Private _importPreviousVersionConfigurationsCommand As RelayCommand

        ''' <summary>
        ''' Gets the import prev configurations command.
        ''' </summary>
        ''' <value>
        ''' The import prev configurations command.
        ''' </value>
        Public ReadOnly Property ImportPreviousVersionConfigurationsCommand As RelayCommand
            Get
                Return If(_importPreviousVersionConfigurationsCommand, ProcessService.AssignCommand(_importPreviousVersionConfigurationsCommand, New RelayCommand(AddressOf ImportPreviousVersionConfigurations)))
            End Get
        End Property

        ''' <summary>
        ''' Imports the configurations of a previous version.
        ''' </summary>
        Private Sub ImportPreviousVersionConfigurations()
            ' The import window is modal, so the code below runs only after it closes.
            Dim importWindow = New iToolsConfigurationImportWindow()
            importWindow.ShowDialog()
            If (importWindow.ViewModel.DialogResult = DialogResult.Ok) Then
                ' The list of the entry chosen in the import control replaces the current list.
                Configurations = importWindow.iToolsConfigurationImportControl.ViewModel.SelectedConfiguration.Configurations
                ' Selects the imported entry flagged IsActive, or Nothing if none is flagged,
                ' which disables the tabs.
                SelectedConfiguration = Configurations.FirstOrDefault(Function(x) x.IsActive)
                MessageBox.Show("Import success", "Import success", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End Sub

        Private _exportConfigurationsCommand As RelayCommand

        ''' <summary>
        ''' Gets the export configurations command.
        ''' </summary>
        ''' <value>
        ''' The export configurations command.
        ''' </value>
        Public ReadOnly Property ExportConfigurationsCommand As RelayCommand
            Get
                Return If(_exportConfigurationsCommand, ProcessService.AssignCommand(_exportConfigurationsCommand, New RelayCommand(AddressOf ExportConfigurations)))
            End Get
        End Property

        ''' <summary>
        ''' Exports the configurations.
        ''' </summary>
        Private Sub ExportConfigurations()
            ' Nothing is exported from an empty list. Otherwise the list is serialized without a
            ' path, so the common ConfigurationService decides the target.
            If (Configurations.Any) Then
                Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(Configurations)
            End If
        End Sub

#End Region

    End Class
End Namespace
