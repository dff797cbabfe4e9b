' Adds the Vault Explorer detail pane tabs and context menu buttons for filters, attachments, work
' folders, folder replication and DataCards, and handles their events. Each Create method reads a
' flag or list from the active profile and registers a tab or button only when it is enabled, so a
' handler can only fire after its Create method has registered the matching tab or button. The tab
' handlers share one pattern: on the first selection they build a control inside the tab's
' WpfHostControl, and on later selections they reuse it and only pass it the newly selected
' entity. The shared collections _usesFilters, _attachmentControls and _dataCards link a
' registered tab back to its configuration or control. Every handler sends its exceptions to
' ShowError instead of letting them reach the host.
Imports System.Windows
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services

Namespace Commands


    ''' <summary>
    ''' A part of <c>VaultExplorerCommands</c> with the attachment, work folder, replication, filter and DataCard commands.
    ''' </summary>
    Partial Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase

        ''' <summary>
        ''' Handles the event that the selected filter tab was changed.
        ''' Creates the needed uses filter control on the tab.
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Private Sub FilterTabSelectionChanged(sender As Object, e As SelectionChangedEventArgs)

            ' The whole body is guarded, so a failed lookup or type cast below ends in ShowError
            ' rather than an unhandled exception in the host.
            Try

                Dim selectedEntity As IEntity = VaultService.GetSelectedEntity(e)

                ' The filter entry is found by comparing the lower-cased text of each key with the
                ' lower-cased text of the sender, so "X.Tab" matches "x.tab"; if no entry matches,
                ' First throws and the Catch handles it.
                Dim usesFilter = _usesFilters.First(Function(x) x.Key.ToString().ToLower().Equals(sender.ToString().ToLower()))

                Dim wpfHost As Zalnomex.Common.Resources.Views.Controls.WpfHostControl = e.Context.UserControl

                ' The host has no child only the first time this tab is shown, so each host builds
                ' its control once and keeps it afterwards.
                If wpfHost.ElementHost.Child Is Nothing Then

                    ' Declared as Object so the ViewModel calls below are late bound and work for
                    ' all three control types, which depends on Option Strict being off.
                    Dim ctrl As Object

                    ' Select Case True runs the first branch whose TypeOf test is true, choosing a
                    ' new control of the same type as the configured filter control.
                    Select Case True
                        Case TypeOf usesFilter.Value Is UsesFilterTabFileControl
                            ctrl = New UsesFilterTabFileControl()

                            ' The configured control is only a template: its tab entries are added
                            ' to the new control's own Tabs collection, so each host gets its own
                            ' control with the same tabs.
                            CType(usesFilter.Value, UsesFilterTabFileControl).ViewModel.Tabs.ToList().ForEach(Sub(x)
                                                                                                                   ctrl.ViewModel.Tabs.Add(x)
                                                                                                               End Sub)

                        Case TypeOf usesFilter.Value Is UsesFilterTabItemControl
                            ctrl = New UsesFilterTabItemControl()

                            CType(usesFilter.Value, UsesFilterTabItemControl).ViewModel.Tabs.ToList().ForEach(Sub(x)
                                                                                                                  ctrl.ViewModel.Tabs.Add(x)
                                                                                                              End Sub)

                        Case TypeOf usesFilter.Value Is UsesFilterTabFolderControl
                            ctrl = New UsesFilterTabFolderControl()

                            CType(usesFilter.Value, UsesFilterTabFolderControl).ViewModel.Tabs.ToList().ForEach(Sub(x)
                                                                                                                    ctrl.ViewModel.Tabs.Add(x)
                                                                                                                End Sub)
                    End Select

                    wpfHost.LoadControl(ctrl)

                End If

                ' Runs on every selection, including the first, through late binding, so the
                ' hosted control must expose ViewModel.SelectedEntity; unlike the other tab
                ' handlers this one also passes Nothing when no entity is selected.
                CObj(wpfHost.ElementHost.Child).ViewModel.SelectedEntity = selectedEntity

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#Region "Attachment tab"

        ''' <summary>
        ''' Adds the attachment tabs to the vault client.
        ''' </summary>
        Private Sub CreateAttachmentTabs()

            ' Only create tabs if activated in the configuration file
            If Not Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableAttachmentTab Then Return

            ' Registers two separate tabs, one for the file detail pane and one for the item
            ' detail pane, both handled by AttachmentTabSelectionChanged.
            VaultExplorer.Loader.AddTab(_attachmentFileDetailPaneTab, VaultExplorer.Instance)
            VaultExplorer.Loader.AddTab(_attachmentItemDetailPaneTab, VaultExplorer.Instance)

        End Sub

        ''' <summary>
        ''' Handles the event, that the attachment tab was activated.
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Private Sub AttachmentTabSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)

            Try

                Dim selectedEntity As IEntity = VaultService.GetSelectedEntity(e)

                ' With no selected entity the handler returns before any control is built, so the
                ' host stays empty until something is selected.
                If selectedEntity Is Nothing Then Return

                Dim wpfHost As Zalnomex.Common.Resources.Views.Controls.WpfHostControl = e.Context.UserControl

                If wpfHost.ElementHost.Child Is Nothing Then

                    Dim control = New AttachmentTabControl()

                    ' Both validation flags are copied into the view model once, when the control
                    ' is built, so later profile changes don't reach a control that already
                    ' exists.
                    control.ViewModel.ValidateState = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.ValidateAttachmentStateOnAttachmentTab
                    control.ViewModel.ValidateRevision = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.ValidateAttachmentRevisionOnAttachmentTab

                    ' Every attachment control that is built is kept in _attachmentControls, in
                    ' addition to being hosted in the tab.
                    _attachmentControls.Add(control)

                    wpfHost.LoadControl(control)

                End If

                ' Attachments are reloaded on every selection, using the selected entity and the
                ' condition lists from the local disc profile.
                CType(wpfHost.ElementHost.Child, AttachmentTabControl).ViewModel.LoadAttachments(selectedEntity, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.AttachmentTabAttachmentsConditionLists)

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

#Region "ManageAttachmentsItem"

        ''' <summary>
        ''' Adds the Manage Attachments command to the item context menu.
        ''' </summary>
        Private Sub CreateManageAttachmentsItem()

            ' OrElse short-circuits, so General is only read when the local disc profile exists;
            ' without a profile no button is added.
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc Is Nothing OrElse Not Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableAttachmentManager Then Return

            ' Added only to the item context menu; the file variant below is registered
            ' separately.
            VaultExplorer.Loader.AddButton(_attachmentsItemCommandItem, {CommandSiteLocation.ItemContextMenu}, VaultExplorer.Instance)

        End Sub

        ''' <summary>
        ''' Handles the event if the Manage Attachments command on items is clicked. Shows the attachments window.
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Public Sub ManageAttachmentsItem(ByVal sender As Object, ByVal e As CommandItemEventArgs)

            Try

                ' With an empty or missing selection no window is opened.
                If e.Context.CurrentSelectionSet Is Nothing OrElse Not e.Context.CurrentSelectionSet.Any() Then Return

                Dim selectedEntities As IEnumerable(Of IEntity) = VaultService.GetSelectedEntities(e)

                Dim attachmentsItemWindow As New ManageAttachmentsItemWindow()
                ' The menu containers come from ActiveiToolsVaultProfile, not the local disc
                ' profile, and are set on the browser configuration before LoadEntities runs.
                attachmentsItemWindow.ManageAttachmentsItemControl.ViewModel.VaultBrowser.Configuration.JobQueuerMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.JobQueuer.JobQueuerMenuContainers
                attachmentsItemWindow.ManageAttachmentsItemControl.ViewModel.VaultBrowser.Configuration.AttachmentCollectorMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.Attachment.AttachmentCollectorMenuContainers

                ' The state validation flag is read from ActiveiToolsVaultProfile, while the
                ' revision validation flag is read from the local disc profile.
                attachmentsItemWindow.ManageAttachmentsItemControl.ViewModel.LoadEntities(selectedEntities, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.General.ValidateAttachmentStateInAttachmentWindow, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.ValidateAttachmentRevisionInAttachmentWindow)

                ' ShowDialog is modal, so the command returns only after the window is closed.
                attachmentsItemWindow.ShowDialog()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

#Region "ManageAttachmentsFile"

        ''' <summary>
        ''' Adds the Manage Attachments command to the file context menu.
        ''' </summary>
        Private Sub CreateManageAttachmentsFile()

            ' Same guard as the item variant, using the same EnableAttachmentManager flag, so both
            ' buttons are switched on or off together.
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc Is Nothing OrElse Not Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableAttachmentManager Then Return

            VaultExplorer.Loader.AddButton(_attachmentsFileCommandItem, {CommandSiteLocation.FileContextMenu}, VaultExplorer.Instance)

        End Sub

        ''' <summary>
        ''' Handles the event if the Manage Attachments command on files is clicked. Shows the attachments window.
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Public Sub ManageAttachmentsFile(ByVal sender As Object, ByVal e As CommandItemEventArgs)

            Try

                ' As with items, an empty selection opens no window.
                If e.Context.CurrentSelectionSet Is Nothing OrElse Not e.Context.CurrentSelectionSet.Any() Then Return

                Dim selectedEntities As IEnumerable(Of IEntity) = VaultService.GetSelectedEntities(e)

                Dim attachmentsFileWindow As New ManageAttachmentsFileWindow()
                attachmentsFileWindow.ManageAttachmentsFileControl.ViewModel.VaultBrowser.Configuration.JobQueuerMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.JobQueuer.JobQueuerMenuContainers
                attachmentsFileWindow.ManageAttachmentsFileControl.ViewModel.VaultBrowser.Configuration.AttachmentCollectorMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.Attachment.AttachmentCollectorMenuContainers

                ' The flags come from the same two profiles as in ManageAttachmentsItem, and only
                ' the window and control types differ.
                attachmentsFileWindow.ManageAttachmentsFileControl.ViewModel.LoadEntities(selectedEntities, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.General.ValidateAttachmentStateInAttachmentWindow, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.ValidateAttachmentRevisionInAttachmentWindow)

                attachmentsFileWindow.ShowDialog()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

#Region "WorkfolderManagement"

        ''' <summary>
        ''' Creates the Manage Workfolder command into the vault client.
        ''' </summary>
        Private Sub CreateManageWorkFolder()

            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc Is Nothing OrElse Not Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableWorkFolderManager Then Return

            VaultExplorer.Loader.AddButton(_manageWorkFolderCommandItem, {CommandSiteLocation.FolderContextMenu}, VaultExplorer.Instance)

        End Sub

        ''' <summary>
        ''' Handles the event that the Manage Workfolder command was clicked.
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Public Sub ManageWorkfolder(ByVal sender As Object, ByVal e As CommandItemEventArgs)

            Try

                ' Stays Nothing unless the window was shown for a non-root folder; it is used only
                ' to decide whether to refresh.
                Dim selectedEntity As Folder = Nothing

                ' Only the first selected element counts, and only if it is a folder; any other
                ' selection does nothing.
                If e.Context.CurrentSelectionSet IsNot Nothing AndAlso e.Context.CurrentSelectionSet.Any() AndAlso e.Context.CurrentSelectionSet.First().TypeId = SelectionTypeId.Folder Then
                    ' The folder is fetched from the server by its id, and the Value of the first
                    ' result is the Folder object.
                    Dim selectedFolder As Folder = VaultService.Connection.FolderManager.GetFoldersByIds({e.Context.CurrentSelectionSet.First().Id}).First().Value
                    ' The root folder is rejected by comparing ids; the method returns with a
                    ' message box and no refresh.
                    If selectedFolder.Id = VaultService.Connection.FolderManager.RootFolder.Id Then

                        MessageBox.Show("Command disabled for root folder, please select an subfolder",
                                        "Root folder denied",
                                        MessageBoxButton.OK, MessageBoxImage.Error)

                        Return
                    End If

                    Dim workfolderWindow As New WorkfolderManagerWindow(selectedFolder)
                    workfolderWindow.ShowActivated = True
                    ' The window's view model receives the original command arguments, so it has
                    ' access to the command context.
                    workfolderWindow.WorkfolderManagerControl.ViewModel.CommandEventArgs = e
                    workfolderWindow.ShowDialog()
                    ' Set only after the modal dialog has closed, so the refresh below follows the
                    ' user's work in the window.
                    selectedEntity = selectedFolder
                End If

                If selectedEntity IsNot Nothing Then
                    ' ForceRefresh asks Vault Explorer to refresh its view once the command
                    ' finishes, so work folder changes become visible.
                    e.Context.ForceRefresh = True
                End If

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

#Region "ReplicateFolders"

        ''' <summary>
        ''' Creates the Command to replicate not existing folders into the work folder
        ''' </summary>
        Private Sub CreateReplicateFolders()

            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc Is Nothing OrElse Not Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableFoldersReplication Then Return

            VaultExplorer.Loader.AddButton(_replicateFolderCommandItem, {CommandSiteLocation.FolderContextMenu}, VaultExplorer.Instance)

        End Sub

        ''' <summary>
        ''' Replicates not existing folders into the work folder
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Public Sub ReplicateFolders(ByVal sender As Object, ByVal e As CommandItemEventArgs)

            ' Called before the Try block, so only the replication call below is covered by
            ' ShowError.
            Dim selectedEntity As IEntity = VaultService.GetSelectedEntity(e)

            Try

                ' The replication of folders that don't exist yet in the work folder is done
                ' entirely by VaultService.
                VaultService.ReplicateFoldersToWorkFolder(selectedEntity)

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

#Region "DataCard Tabs"

        ''' <summary>
        ''' Creates all defined DataCardTabs
        ''' </summary>
        Private Sub CreateDataCardTabs()

            ' Every DataCard in the local disc profile is visited; inactive cards are skipped.
            For Each card As DataCard In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.DataCard.DataCards

                If Not card.IsActive Then Continue For

                For Each cardEntityClass As Zalnomex.Common.Vault.Models.EntityClass In card.EntityClasses

                    ' Only entity classes marked as checked get a tab, so one card can produce
                    ' several tabs, one per checked class.
                    If Not cardEntityClass.ClassIdChecked Then Continue For

                    ' A card without tabs gets no detail pane tab at all.
                    If card.Tabs.Any Then

                        ' The tab id is "ClassId.Name", for example a class id FILE and a card
                        ' named Drawing give "FILE.Drawing"; the selection type comes from the
                        ' class id and internal id, and every DataCard tab uses the type of
                        ' HostControl as its control.
                        Dim tab As New DetailPaneTab(String.Format("{0}.{1}", cardEntityClass.ClassId, card.Name),
                                                     card.DisplayName,
                                                     cardEntityClass.ClassId.ToSelectionTypeId(cardEntityClass.InternalId),
                                                     HostControl.GetType())

                        VaultExplorer.Loader.AddTab(tab, VaultExplorer.Instance)
                        ' _dataCards maps each tab to its card, and DataCardTabSelectionChanged
                        ' later looks the card up by the tab's text.
                        _dataCards.Add(tab, card)
                    End If

                Next

            Next

        End Sub

        ''' <summary>
        ''' Handles the event, that the DataCard Tab was selected
        ''' </summary>
        ''' <param name="sender">Defines the object where this event occured on.</param>
        ''' <param name="e">Contains the event information.</param>
        Private Sub DataCardTabSelectionChanged(sender As Object, e As SelectionChangedEventArgs)

            Try

                Dim selectedEntity As IEntity = VaultService.GetSelectedEntity(e)

                ' The card is found by comparing lower-cased strings, like the filter lookup; this
                ' runs before the selection check, so an unknown sender reaches ShowError even
                ' when nothing is selected.
                Dim dataCardEntry = _dataCards.First(Function(x) x.Key.ToString().ToLower().Equals(sender.ToString().ToLower()))

                If selectedEntity Is Nothing Then Return

                ' LoadDataCard receives the entity, the matching card definition and the event
                ' arguments, which carry the tab's host context.
                LoadDataCard(selectedEntity, dataCardEntry.Value, e)

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

#End Region

    End Class

End Namespace
