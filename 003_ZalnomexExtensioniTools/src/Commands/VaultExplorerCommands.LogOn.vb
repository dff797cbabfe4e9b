' Runs the explorer log-on steps: it copies the iTools configuration stored in the vault into a
' local JSON file and an in-memory collection, then synchronizes the work folder and attaches
' handlers to the command items and detail-pane tabs. The vault name captured on the first
' successful log-on becomes StartupVault, and later log-ons compare against it to choose real
' handlers or restart placeholders. The file also adds the number-reservation button when the
' active profile allows it, opens its dialog, and reads saved work-folder synchronization states
' from disk. Configuration is refreshed before the work folder is synchronized and before any
' handler is attached.
Imports System.Collections.ObjectModel
Imports System.IO
Imports Zalnomex.Extension.iTools.Models.UpdateAndReplicate
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Helpers
Imports Zalnomex.Common.Vault.Models

Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.ViewModels
Imports Zalnomex.Extension.iTools.Views
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports System.Windows.Controls

Imports Common = Zalnomex.Common.Services
Imports CommonVault = Zalnomex.Common.Vault.Services
Imports Zalnomex.Common

Namespace Commands
    Partial Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase

#Region " COMMAND EVENTS "
        ''' <summary>
        ''' Handles each log-on and decides which handlers the command items and tabs receive for
        ''' this session.
        ''' </summary>
        Private Sub OnLogOn()
            Try
                ' Without a validated license nothing is refreshed or wired, so the command items
                ' get no Execute handlers from this method.
                If Not LicenseValidated Then
                    Return
                End If

                ' A new service is built on every log-on, so VaultService.Connection.Vault below
                ' reflects the vault just connected.
                VaultService = New Zalnomex.Common.Vault.Services.VaultExplorer.VaultService(Me.VaultExplorer.Loader.Application)
                ' Reads the typed configuration collection stored in the vault under the iTools
                ' storage key; Nothing means the vault holds no stored value there.
                Dim vaultConfigurations = CommonVault.ConfigurationService.GetVaultData(Of ObservableCollection(Of iToolsConfiguration))(Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurationVaultStorageKey)
                If vaultConfigurations IsNot Nothing Then
                    ' The local file and the in-memory collection are both set from the vault
                    ' copy, so later readers of either see what the vault holds.
                    Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(vaultConfigurations, Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsLocalConfigurationPath)
                    Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurationsLocalDisc = vaultConfigurations
                Else
                    ' With nothing stored in the vault, the local file is removed, so a
                    ' configuration written by an earlier log-on does not remain on disk.
                    Zalnomex.Common.Services.FileService.DeleteFile(Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsLocalConfigurationPath)
                End If

                SynchronizeWorkfolder()

                ' Real handlers are attached when no startup vault is recorded yet or when the
                ' same vault is opened again. For example, with StartupVault empty any vault gets
                ' real handlers; with StartupVault "A", logging on to "B" takes the Else branch.
                If String.IsNullOrWhiteSpace(StartupVault) OrElse StartupVault = VaultService.Connection.Vault Then

                    AddHandler _manageConfigurationCommandItem.Execute, AddressOf ManageConfiguration
                    AddHandler _aboutCommandItem.Execute, AddressOf About
                    AddHandler _manageWorkFolderCommandItem.Execute, AddressOf ManageWorkfolder
                    AddHandler _replicateFolderCommandItem.Execute, AddressOf ReplicateFolders
                    AddHandler _reserveNumbersCommandItem.Execute, AddressOf ReserveNumbers
                    AddHandler _attachmentsFileCommandItem.Execute, AddressOf ManageAttachmentsFile
                    AddHandler _attachmentsItemCommandItem.Execute, AddressOf ManageAttachmentsItem

                    AddHandler _quickNewFileCommandItem.Execute, AddressOf QuickNewFileDialog
                    AddHandler _quickNewFolderCommandItem.Execute, AddressOf QuickNewFolderDialog
                    AddHandler _addFromDiscCommandItem.Execute, AddressOf AddFromDisc

                    ' The file and item variants of each tab share one handler, so that handler
                    ' serves both entity kinds.
                    AddHandler _usesWhereUsedFileDetailPaneTab.SelectionChanged, AddressOf UsesWhereUsedTabSelectionChanged
                    AddHandler _usesWhereUsedItemDetailPaneTab.SelectionChanged, AddressOf UsesWhereUsedTabSelectionChanged
                    AddHandler _attachmentFileDetailPaneTab.SelectionChanged, AddressOf AttachmentTabSelectionChanged
                    AddHandler _attachmentItemDetailPaneTab.SelectionChanged, AddressOf AttachmentTabSelectionChanged

                    ' This collection holds command items directly, while the collections below
                    ' are enumerated as pairs whose Key is the command item or tab; ToList copies
                    ' the pairs before ForEach runs.
                    _attachFromDiscCommandItems.ForEach(Sub(x) AddHandler x.Execute, AddressOf AttachFromDisc)
                    _attachmentCollectorCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CollectAttachments)
                    _jobQueuerCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf QueueJobs)
                    _quickProjectCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf QuickProject)
                    _quickNewCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf QuickNew)
                    _quickProcessCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf QuickProcess)

                    ' Data-card and filter tabs are wired through their SelectionChanged events,
                    ' not Execute.
                    _dataCards.ToList().ForEach(Sub(x) AddHandler x.Key.SelectionChanged, AddressOf DataCardTabSelectionChanged)
                    _usesFilters.ToList().ForEach(Sub(x) AddHandler x.Key.SelectionChanged, AddressOf FilterTabSelectionChanged)
                Else
                    ' For a vault other than the startup one, the same set of items is wired to a
                    ' placeholder handler instead of the real commands.
                    AddHandler _manageConfigurationCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _aboutCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _manageWorkFolderCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _replicateFolderCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _reserveNumbersCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _attachmentsFileCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _attachmentsItemCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart

                    AddHandler _quickNewFileCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _quickNewFolderCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart
                    AddHandler _addFromDiscCommandItem.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart

                    ' Tabs get a separate placeholder whose signature fits SelectionChanged rather
                    ' than Execute.
                    AddHandler _usesWhereUsedFileDetailPaneTab.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart
                    AddHandler _usesWhereUsedItemDetailPaneTab.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart
                    AddHandler _attachmentFileDetailPaneTab.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart
                    AddHandler _attachmentItemDetailPaneTab.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart

                    _attachFromDiscCommandItems.ForEach(Sub(x) AddHandler x.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)
                    _attachmentCollectorCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)
                    _jobQueuerCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)
                    _quickProjectCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)
                    _quickNewCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)
                    _quickProcessCommandItems.ToList().ForEach(Sub(x) AddHandler x.Key.Execute, AddressOf CommonVault.ConfigurationService.CommandItemNotImplementedUntilRestart)

                    _dataCards.ToList().ForEach(Sub(x) AddHandler x.Key.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart)
                    _usesFilters.ToList().ForEach(Sub(x) AddHandler x.Key.SelectionChanged, AddressOf CommonVault.ConfigurationService.DetailTabPanelNotImplementedUntilRestart)
                End If

                ' This is recorded only after the first wiring, so the comparison above always sees
                ' the vault bound at startup. It is skipped if any step above throws.
                If String.IsNullOrWhiteSpace(StartupVault) Then StartupVault = VaultService.Connection.Vault
            Catch ex As Exception
                ' Any failure in reading storage, synchronizing or wiring lands here; wiring steps
                ' after the failing one are skipped.
                ShowError(ex)
            End Try
        End Sub


#End Region

#Region " COMMAND ITEMS "

#End Region

#Region " COMMAND FUNCTIONS "
        ''' <summary>
        ''' Reads the active profile without a null check, so a profile must already be loaded
        ''' before this is called.
        ''' </summary>
        Private Sub CreateReseveNumbers()
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableNumberReserve Then
                Me.VaultExplorer.Loader.AddButton(_reserveNumbersCommandItem, {Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.ToolsMenu}, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
            End If
        End Sub

        ''' <summary>
        ''' Opens the reservation window modally; the event arguments are not used.
        ''' </summary>
        Private Sub ReserveNumbers(sender As Object, e As CommandItemEventArgs)
            Dim reserveNumberWindow As New Zalnomex.Common.Vault.Views.Windows.ReserveNumbersWindow()
            reserveNumberWindow.ShowDialog()
        End Sub


        ''' <summary>
        ''' Gets the work folder synchronization states. Returns an enumerable collection of synchronization states
        ''' </summary>
        ''' <returns>IEnumerable(Of Object)</returns>
        Private Function GetWorkFolderSynchronizationStates() As IEnumerable(Of Object)
            ' Returns an empty sequence when no profile is active or the profile lists no
            ' synchronizations.
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc IsNot Nothing AndAlso
                Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.WorkFolder.Synchronizations.Any Then
                Dim result As New ObservableCollection(Of Object)()
                ' A missing states file yields an empty array even when synchronizations are
                ' configured.
                If IO.File.Exists(Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsWorkfolderSynchronizationStatesPath) Then

                    Dim obsSyncStates As ObservableCollection(Of Object) =
                            Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of Object))(Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsWorkfolderSynchronizationStatesPath)
                    ' Only a non-empty deserialized list is converted; a null or empty result
                    ' leaves the empty collection in place.
                    If obsSyncStates IsNot Nothing AndAlso obsSyncStates.Any Then result = CommonVault.ConfigurationService.ToCommonConfigurations(obsSyncStates)
                End If
                ' Returns an array copy, not the observable collection itself.
                Return result.ToArray
            End If

            ' Reached only when the profile check above fails.
            Return Enumerable.Empty(Of Object)()
        End Function

#End Region
    End Class
End Namespace
