' Registers the iTools commands and detail-pane tabs for the Vault Explorer and manages them
' across loader and connection events. The constructor first subscribes to the connection-change,
' log-on, start-up and shut-down events. It then builds the configuration and about commands, and
' builds the remaining commands and tabs only when a local-disc vault profile is active. Each
' fixed command or tab is a field, and dictionaries pair each generated command with the object
' that describes it. Start-up checks the license, shut-down releases it and runs workfolder
' scripts, and log-out detaches every execute and selection handler listed here.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Inventor
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Loader.Vault
Imports SelectionType = Zalnomex.Common.Vault.Enums.SelectionType

Namespace Commands
    Partial Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase

#Region " - Properties - "
        ''' <summary>
        ''' Result of the license check made in OnStartUp; it stays False until that event has run.
        ''' </summary>
        Private Property LicenseValidated As Boolean

        Private Property _reserveNumbersCommandItem As New CommandItem("iTools.ReserveNumbersCommandId", "Reserve numbers") With {.Image = Icons.NumberingScheme_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        ''' <summary>
        ''' Keyed by each generated quick-project command; on log-out every key has its QuickProject
        ''' handler detached, while the QuickProjectBase values are left in place.
        ''' </summary>
        Private Property _quickProjectCommandItems As New Dictionary(Of CommandItem, QuickProjectBase)
        ''' <summary>
        ''' Declared Shared, so the event belongs to the class rather than to any one instance and
        ''' its handlers are common to all instances.
        ''' </summary>
        Private Shared Event OnQuickProject As OnQuickProjectEventHandler
        Private Property _attachmentCollectorCommandItems As New Dictionary(Of CommandItem, AttachmentCollectorBase)
        Private Property _jobQueuerCommandItems As New Dictionary(Of CommandItem, JobQueuerBase)
        Private Property _quickNewFileCommandItem As New CommandItem("iTools.QuickNewFileCommandId", "New file") With {.Image = Icons.New_Yellow_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        Private Property _quickNewFolderCommandItem As New CommandItem("iTools.QuickNewFolderCommandId", "New folder") With {.Image = Icons.New_Yellow_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        Private Property _quickNewCommandItems As New Dictionary(Of CommandItem, QuickNewBase)
        Private Property _quickProcessCommandItems As New Dictionary(Of CommandItem, QuickProcessBase)
        Private Property _manageConfigurationCommandItem As New CommandItem("iTools.ManageiToolsConfigurationCommandId", "iTools configuration") With {.Image = Icons.Fenlatra_C_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        Private Property _aboutCommandItem As New CommandItem("iTools.AboutCommandId", "About iTools") With {.Image = Icons.Fenlatra_C_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        ''' <summary>
        ''' The file and item variants share a caption but differ in id and selection type, and on
        ''' log-out both are detached from the same UsesWhereUsedTabSelectionChanged handler.
        ''' </summary>
        Private Property _usesWhereUsedFileDetailPaneTab As New DetailPaneTab("iTools.FileUsesWhereUsedTabId", "Uses | Where Used", SelectionTypeId.File, HostControl.GetType())
        Private Property _usesWhereUsedItemDetailPaneTab As New DetailPaneTab("iTools.ItemUsesWhereUsedTabId", "Uses | Where Used", SelectionTypeId.Item, HostControl.GetType())
        ''' <summary>
        ''' Keys are the filter tabs used by Uses | Where Used; on log-out each key loses its
        ''' FilterTabSelectionChanged handler. Values are held as untyped Object.
        ''' </summary>
        Private Property _usesFilters As New Dictionary(Of DetailPaneTab, Object)
        Private Property _attachmentFileDetailPaneTab As New DetailPaneTab("iTools.FileAttachmentTabId", "Attachments", SelectionTypeId.File, HostControl.GetType())
        Private Property _attachmentItemDetailPaneTab As New DetailPaneTab("iTools.ItemAttachmentTabId", "Attachments", SelectionTypeId.Item, HostControl.GetType())
        ''' <summary>
        ''' Kept so that log-out can reach every attachment tab control and clear its view model's
        ''' VaultBrowser.
        ''' </summary>
        Private Property _attachmentControls As New List(Of AttachmentTabControl)
        ''' <summary>
        ''' Multi-select is enabled and navigation is limited to items; the file variant below
        ''' differs only in its id and its file navigation type.
        ''' </summary>
        Private Property _attachmentsItemCommandItem As CommandItem = New CommandItem("iTools.AttachmentsItemCommandId", "Manage attachments") With
            {
            .MultiSelectEnabled = True,
            .NavigationTypes = {SelectionType.Item.ToSelectionTypeId},
            .Image = Icons.Attachment_Black_16x16,
            .ToolbarPaintStyle = PaintStyle.Glyph
        }
        Private Property _attachmentsFileCommandItem As CommandItem = New CommandItem("iTools.AttachmentsFileCommandId", "Manage attachments") With
            {
            .MultiSelectEnabled = True,
            .NavigationTypes = {SelectionType.File.ToSelectionTypeId},
            .Image = Icons.Attachment_Black_16x16,
            .ToolbarPaintStyle = PaintStyle.Glyph
        }
        Private Property _manageWorkFolderCommandItem As New CommandItem("iTools.ManageWorkfolderCommandId", "Manage workfolder") With {.Image = Icons.Folder_Vault_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        Private Property _replicateFolderCommandItem As New CommandItem("iTools.ReplicatefolderCommandId", "Replicate folder(s) to work folder") With {.Image = Icons.Folder_Vault_GoToWorkFolder_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
        ''' <summary>
        ''' Data cards keyed by their detail-pane tab; each tab is detached from
        ''' DataCardTabSelectionChanged on log-out.
        ''' </summary>
        Private Property _dataCards As New Dictionary(Of DetailPaneTab, DataCard)
        ''' <summary>
        ''' Plain list rather than a dictionary, because every entry shares the single
        ''' AttachFromDisc handler and needs no extra data.
        ''' </summary>
        Private Property _attachFromDiscCommandItems As New List(Of CommandItem)
        Private Property _addFromDiscCommandItem As New CommandItem("iTools.AddFromDiscCommandId", "Add from disc") With {.Image = Icons.Add_Gray_16x16, .ToolbarPaintStyle = PaintStyle.Glyph}
#End Region

#Region " - Constructors - "
        Public Sub New()
            Try
                ' Subscribing comes first, so a failure in any Create step below still leaves
                ' these four event handlers attached.
                AddHandler VaultService.OnVaultConnetionChanged, AddressOf OnVaultConnetionChanged
                AddHandler VaultExplorer.Loader.OnLogOn, AddressOf OnLogOn
                AddHandler VaultExplorer.Loader.OnStartUp, AddressOf OnStartUp
                AddHandler VaultExplorer.Loader.OnShutdown, AddressOf OnShutdown
                CreateManageConfiguration()
                CreateAbout()
                ' Early exit: without an active local-disc profile only the configuration and
                ' about commands exist, and every later Create step is skipped.
                If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc Is Nothing Then Return
                CreateUsesFilterTabs() 'Used for filters for Uses | Where Used
                CreateAttachmentTabs() 'Initialize tabs for attachments
                CreateManageAttachmentsFile()
                CreateManageAttachmentsItem()
                CreateUsesWhereUsedTabs()
                CreateJobQueuers()
                CreateAttachmentCollectors()
                CreateManageWorkFolder()
                CreateReplicateFolders()
                CreateQuickProjects()
                CreateQuickNews()
                CreateAddAttachFromDisc()
                CreateReseveNumbers()
                CreateDataCardTabs()
                CreateHiddenCommands()
                CreateQuickProcesses()
            Catch ex As Exception
                ' An exception here stops creation at the failing step; commands and tabs built
                ' before it remain, and later ones are never created.
                ShowError(ex)
            End Try
        End Sub

        Private Sub ShowError(ex As Exception)
            ' The message is formatted through ToErrorDescription, and this instance's ToString is
            ' passed as the second argument to the Vault forms library.
            Autodesk.DataManagement.Client.Framework.Forms.Library.ShowError(ex.Message.ToErrorDescription(), ToString())
        End Sub
#End Region

#Region " - Loader events - "
        Private Sub OnStartUp(ByRef loader As LoaderExplorer)
            ' Only the outcome is stored; the loader argument is not used.
            LicenseValidated = LicenseService.ValidateLicense()
        End Sub

        Private Sub OnShutdown(ByRef loader As LoaderExplorer)
            ' The license is released before the workfolder scripts run; there is no Try here, so
            ' an exception from ReleaseLicense would stop the scripts from running.
            LicenseService.ReleaseLicense()
            RunSynchronizeWorkfolderShutdownScripts()
        End Sub

        Public Sub OnVaultConnetionChanged(sender As Object, e As ConnectionEventArgs, connectionState As VaultConnectionChange)
            Try
                ' Only LogOut is handled; every other connection change passes through with no
                ' action.
                Select Case connectionState
                    Case VaultConnectionChange.LogOut
                        RemoveHandler _manageConfigurationCommandItem.Execute, AddressOf ManageConfiguration
                        RemoveHandler _aboutCommandItem.Execute, AddressOf About
                        RemoveHandler _manageWorkFolderCommandItem.Execute, AddressOf ManageWorkfolder
                        RemoveHandler _replicateFolderCommandItem.Execute, AddressOf ReplicateFolders
                        RemoveHandler _reserveNumbersCommandItem.Execute, AddressOf ReserveNumbers
                        RemoveHandler _attachmentsFileCommandItem.Execute, AddressOf ManageAttachmentsFile
                        RemoveHandler _attachmentsItemCommandItem.Execute, AddressOf ManageAttachmentsItem
                        RemoveHandler _quickNewFileCommandItem.Execute, AddressOf QuickNewFileDialog
                        RemoveHandler _quickNewFolderCommandItem.Execute, AddressOf QuickNewFolderDialog
                        RemoveHandler _addFromDiscCommandItem.Execute, AddressOf AddFromDisc
                        RemoveHandler _usesWhereUsedFileDetailPaneTab.SelectionChanged, AddressOf UsesWhereUsedTabSelectionChanged
                        RemoveHandler _usesWhereUsedItemDetailPaneTab.SelectionChanged, AddressOf UsesWhereUsedTabSelectionChanged
                        ' The list of attach-from-disc commands supports ForEach directly, so no
                        ' copy is needed here, unlike the dictionaries below.
                        _attachFromDiscCommandItems.ForEach(Sub(x) RemoveHandler x.Execute, AddressOf AttachFromDisc)
                        ' Dictionaries have no ForEach, so ToList copies their key/value pairs
                        ' into a List for iteration; only the keys, which are the command items,
                        ' are used.
                        _attachmentCollectorCommandItems.ToList.ForEach(Sub(x) RemoveHandler x.Key.Execute, AddressOf CollectAttachments)
                        _jobQueuerCommandItems.ToList.ForEach(Sub(x) RemoveHandler x.Key.Execute, AddressOf QueueJobs)
                        _quickProjectCommandItems.ToList.ForEach(Sub(x) RemoveHandler x.Key.Execute, AddressOf QuickProject)
                        _quickNewCommandItems.ToList.ForEach(Sub(x) RemoveHandler x.Key.Execute, AddressOf QuickNew)
                        _quickProcessCommandItems.ToList.ForEach(Sub(x) RemoveHandler x.Key.Execute, AddressOf QuickProcess)
                        _dataCards.ToList.ForEach(Sub(x) RemoveHandler x.Key.SelectionChanged, AddressOf DataCardTabSelectionChanged)
                        _usesFilters.ToList.ForEach(Sub(x) RemoveHandler x.Key.SelectionChanged, AddressOf FilterTabSelectionChanged)
                        ' Setting VaultBrowser to Nothing leaves no attachment view model pointing
                        ' at a browser after log-out; the controls themselves stay in the list.
                        _attachmentControls.ForEach(Sub(x) x.ViewModel.VaultBrowser = Nothing)
                End Select
            Catch ex As Exception
                ' Any exception thrown while detaching is shown to the user instead of being
                ' passed back to the connection event.
                ShowError(ex)
            End Try
        End Sub
#End Region

    End Class
End Namespace
