' Runs a configurable validation pass over Vault files. It collects the folders under a scan
' folder, filters each folder's latest files by checked parent extensions and condition lists, and
' inspects each parent's design-visualization attachments. Misplaced attachments are added to two
' lazily built Vault browser grids, whose context menus can move or delete them. Attachments that
' meet condition lists can have their hidden flag flipped through a download, checkout and checkin
' cycle. When a checked attachment extension is still unmatched after state and revision
' filtering, the configured jobs are queued for the parent. Moves, deletions, visibility changes
' and queued jobs are appended to LogItems, which can be cleared or exported as CSV.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Web.Services.Description
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Forms.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Only the PropertyChanged event is declared here. The PropertyChanged weaver raises it for
	''' the auto-properties. The AlsoNotifyFor attributes extend each notification to dependent
	''' properties, such as the command and browser properties, so bindings on them refresh too.
	''' </summary>
	Public Class AttachmentValidatorFileConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' Ties the logout handler to the hosting control's lifetime. On Unloaded, a running
		''' validation is asked to stop and SaveViewStates is detached from VaultService. On Loaded,
		''' it is attached again only if a browser has already been registered. Removing before
		''' adding keeps a single subscription when Loaded fires more than once.
		''' </summary>
		Public Sub New(mainControl As AttachmentValidateFileConfigurationControl)
			MyBase.New()
			Me.MainControl = mainControl
			AddHandler Me.MainControl.Unloaded,
			Sub()
				Me.CancelValidation = True
				RemoveHandler VaultService.OnVaultConnetionChanged, AddressOf SaveViewStates
			End Sub
			AddHandler Me.MainControl.Loaded,
			Sub()
				If _saveViewBrowsers.Count > 0 Then
					RemoveHandler VaultService.OnVaultConnetionChanged, AddressOf SaveViewStates
					AddHandler VaultService.OnVaultConnetionChanged, AddressOf SaveViewStates
				End If
			End Sub
		End Sub

		''' <summary>
		''' Lists the browsers whose view state is written at logout. AddSaveViewCommand fills it
		''' and nothing here removes entries, so a browser stays registered for the life of this
		''' view model.
		''' </summary>
		Private ReadOnly _saveViewBrowsers As New List(Of VaultBrowserControl)

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' Set by the parent extension list selection. RemoveParentExtension removes this item, and
		''' changing it refreshes the remove command.
		''' </summary>
		<AlsoNotifyFor(NameOf(RemoveParentExtensionCommand))>
		Public Property SelectedParentExtension As Models.Extension

		''' <summary>
		''' The backing store is itself an auto-property, so replacing it makes the weaver notify
		''' Configuration and every command that depends on it.
		''' </summary>
		<AlsoNotifyFor(NameOf(Configuration),
			NameOf(VaultBrowserAttachmentsNotInTargetFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand),
			NameOf(AddParentExtensionCommand),
			NameOf(RemoveParentExtensionCommand),
			NameOf(SelectScanFolderCommand),
			NameOf(BrowseScanFolderCommand),
			NameOf(BrowseAttachmentTargetFolderCommand))>
		Private Property _configuration As AttachmentValidatorFile

		''' <summary>
		''' Assigning a configuration also rebinds both visibility condition-list editors on the
		''' main control to the new lists, so edits made there write straight into this
		''' configuration. Nothing clears the backing value but leaves the editors on the previous
		''' lists.
		''' </summary>
		Public Property Configuration As AttachmentValidatorFile
			Get
				Return _configuration
			End Get
			Set(value As AttachmentValidatorFile)
				Me._configuration = value
				If value Is Nothing Then Exit Property

				MainControl.MakeAttachmentHiddenConditionListConfigurationControl.ViewModel.ConditionLists = value.MakeAttachmentHiddenConditionLists
				MainControl.MakeAttachmentHiddenConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				MainControl.MakeAttachmentVisibleConditionListConfigurationControl.ViewModel.ConditionLists = value.MakeAttachmentVisibleConditionLists
				MainControl.MakeAttachmentVisibleConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
			End Set
		End Property

		Public ReadOnly Property AttachmentsVisibilityVisible As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Status and the texts below are progress lines updated during StartValidation: the
		''' overall state, a folder count such as "Scanned folders: 3/12", the per-folder file
		''' count, jobs queued, misplaced attachments and visibility changes.
		''' </summary>
		Public Property Status As String

		Public Property FolderStatus As String

		Public Property FileStatus As String

		Public Property JobStatus As String

		Public Property MisplacedStatus As String

		Public Property VisibilityStatus As String

		Public Property MainControl As AttachmentValidateFileConfigurationControl

		''' <summary>
		''' Defaults to the shared instance. The lazy browser getters test
		''' VaultService.Instance.IsConnected rather than this property.
		''' </summary>
		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInParentFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand),
			NameOf(VaultBrowserAttachmentsNotInTargetFolder),
			NameOf(SelectScanFolderCommand),
			NameOf(BrowseScanFolderCommand),
			NameOf(BrowseAttachmentTargetFolderCommand))>
		Public Property VaultService As VaultService = VaultService.Instance

		''' <summary>
		''' Acts as a cooperative stop flag that StartValidation reads before each parent file.
		''' CancelValidationSub and the control's Unloaded handler set it, and the start of each run
		''' clears it.
		''' </summary>
		<AlsoNotifyFor(NameOf(StartValidationCommand))>
		Public Property CancelValidation As Boolean

		''' <summary>
		''' Shared log for validation results, moves, deletions and visibility changes. ExportLog
		''' writes it in order and ClearLog empties it.
		''' </summary>
		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInParentFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand),
			NameOf(VaultBrowserAttachmentsNotInTargetFolder),
			NameOf(ExportLogCommand))>
		Public Property LogItems As New ObservableCollection(Of AttachmentValidatorFileLogItem)

		''' <summary>
		''' WPF host for the WinForms not-in-parent-folder browser. The browser's getter and setter
		''' assign the browser as Child, so the host always shows the current instance.
		''' </summary>
		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInParentFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand))>
		Public Property VaultBrowserAttachmentsNotInParentFolderWindowsFormsHost As New WindowsFormsHost With {.HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}

		''' <summary>
		''' Same role as the parent-folder host, for the not-in-target-folder browser.
		''' </summary>
		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInTargetFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand))>
		Public Property VaultBrowserAttachmentsNotInTargetFolderWindowsFormsHost As New WindowsFormsHost With {.HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}

		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInParentFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand))>
		Private Property _vaultBrowserAttachmentsNotInParentFolder As VaultBrowserControl

		''' <summary>
		''' The browser is built on the first read that happens while connected. While disconnected,
		''' Nothing is returned and a later read tries again. Construction creates a multi-select
		''' details grid, registers it for logout view saving, and adds a Delete entry and a "Move
		''' to parent folder" entry to its context menu. The view id string keeps this grid's saved
		''' layout separate from the target-folder grid.
		''' </summary>
		Public Property VaultBrowserAttachmentsNotInParentFolder As VaultBrowserControl
			Get
				If _vaultBrowserAttachmentsNotInParentFolder Is Nothing AndAlso VaultService.Instance.IsConnected Then
					Dim columns = {New KeyValuePair(Of String, Boolean)("EntityIcon", False),
						New KeyValuePair(Of String, Boolean)("Name", False),
						New KeyValuePair(Of String, Boolean)("FolderPath", False),
						New KeyValuePair(Of String, Boolean)("State(Ver)", False),
						New KeyValuePair(Of String, Boolean)("Revision", False),
						New KeyValuePair(Of String, Boolean)("Name", True)
					}.ToList
					Dim browserConfiguration = New VaultBrowserConfiguration("AttachmentValidatorAttachmentsNotInParentFolder.FileViewId", columns) With {
						.OpenEntity = False,
							.MultiSelect = True
					}
					_vaultBrowserAttachmentsNotInParentFolder = New VaultBrowserControl(browserConfiguration)
					_vaultBrowserAttachmentsNotInParentFolder.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Details
					_vaultBrowserAttachmentsNotInParentFolder.Dock = System.Windows.Forms.DockStyle.Fill
					AddSaveViewCommand(_vaultBrowserAttachmentsNotInParentFolder)

					AddDeleteCommand(_vaultBrowserAttachmentsNotInParentFolder)

					AddHandler _vaultBrowserAttachmentsNotInParentFolder.GetContextMenu,
					Sub(getContextSender As Object, getContextMenuArguments As Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency.GetContextMenuArgs)
						Dim extractToFolder = New Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem($"Move to parent folder", Nothing, Nothing) With {
								.OnExecute =
								Sub(sender As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem, state As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem.MenuItemState)
									If MessageBox.Show("Warning, all selected files will be moved to respective parent folder, proceed?", "Warning", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
										Try
											' The selection is copied with ToList because each
											' successful move removes that entry from the grid
											' content while the loop runs.
											For Each attachmentVaultBrowserEntity In _vaultBrowserAttachmentsNotInParentFolder.NavigationModel.SelectedContent.ToList
												' Looks up the attachment's latest parents. With
												' more than one parent there is no single
												' destination, so the move is refused and every
												' parent's full name is logged. With no parent,
												' First raises and the Catch below shows the error,
												' ending the remaining moves.
												Dim parents = VaultService.GetFileParents(attachmentVaultBrowserEntity.EntityIterationId.ToSingleArray, True, True, Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Latest)
												If parents.Count > 1 Then
													LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Move failed, attachment has more than one parents {String.Join(";", parents.Select(Function(x) x.ToVaultFullName).ToArray)}"))
												Else
													' The single parent's folder id is resolved to a
													' web-service Folder, which gives the FullName used
													' for the path check.
													Dim parentFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(parents.First.FolderId)
													' Looks up a latest file at
													' "parentFolder/attachmentName". The code treats an
													' Id of -1 as no file at that path; any other Id
													' means a name clash, so the attachment stays where
													' it is and the clash is logged.
													If VaultService.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({parentFolder.FullName & "/" & attachmentVaultBrowserEntity.EntityName}).FirstOrDefault.Id <> -1 Then
														LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Move failed, attachment name already exist in parent folder {parentFolder.FullName}"))
													Else
														' Moves the master from its current folder to the
														' parent's folder, then drops the entry from the
														' grid so it no longer shows as misplaced.
														VaultService.Connection.WebServiceManager.DocumentService.MoveFile(attachmentVaultBrowserEntity.EntityMasterId, attachmentVaultBrowserEntity.ToFileIteration.FolderId, parentFolder.Id)
														_vaultBrowserAttachmentsNotInParentFolder.NavigationModel.RemoveContent(attachmentVaultBrowserEntity.ToSingleArray)
														LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Successfully moved to: {parentFolder.FullName}"))
													End If
												End If
											Next
										Catch ex As Exception
											' Any failure ends the loop. Files moved before the
											' failure stay moved and logged, and the remaining
											' selected files are left untouched.
											ProcessService.ShowErrorMessagebox(ex)
										End Try
									End If
								End Sub
						}
						' Runs on every context-menu request, next to the Delete entry that
						' AddDeleteCommand's separate handler adds.
						getContextMenuArguments.AddMenu(extractToFolder, False)
					End Sub

					VaultBrowserAttachmentsNotInParentFolderWindowsFormsHost.Child = _vaultBrowserAttachmentsNotInParentFolder
				End If
				Return _vaultBrowserAttachmentsNotInParentFolder
			End Get
			Set(value As VaultBrowserControl)
				' Replacing the browser rehosts it only. View-state registration and context menus
				' are added solely by the lazy getter.
				_vaultBrowserAttachmentsNotInParentFolder = value
				VaultBrowserAttachmentsNotInParentFolderWindowsFormsHost.Child = _vaultBrowserAttachmentsNotInParentFolder
			End Set
		End Property

		<AlsoNotifyFor(NameOf(VaultBrowserAttachmentsNotInTargetFolder),
			NameOf(StartValidationCommand),
			NameOf(ClearLogCommand))>
		Private Property _vaultBrowserAttachmentsNotInTargetFolder As VaultBrowserControl

		''' <summary>
		''' Built lazily like the parent-folder browser, with its own view id. Its move entry
		''' targets Configuration.AttachmentTargetFolder, whose name is read each time the menu
		''' opens, so the label follows later folder changes.
		''' </summary>
		Public Property VaultBrowserAttachmentsNotInTargetFolder As VaultBrowserControl
			Get
				If _vaultBrowserAttachmentsNotInTargetFolder Is Nothing AndAlso VaultService.Instance.IsConnected Then
					Dim columns = {New KeyValuePair(Of String, Boolean)("EntityIcon", False),
						New KeyValuePair(Of String, Boolean)("Name", False),
						New KeyValuePair(Of String, Boolean)("FolderPath", False),
						New KeyValuePair(Of String, Boolean)("State(Ver)", False),
						New KeyValuePair(Of String, Boolean)("Revision", False),
						New KeyValuePair(Of String, Boolean)("Name", True)
					}.ToList
					Dim browserConfiguration = New VaultBrowserConfiguration("AttachmentValidatorAttachmentsNotInTargetFolder.FileViewId", columns) With {
						.OpenEntity = False,
							.MultiSelect = True
					}
					_vaultBrowserAttachmentsNotInTargetFolder = New VaultBrowserControl(browserConfiguration)
					_vaultBrowserAttachmentsNotInTargetFolder.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Details
					_vaultBrowserAttachmentsNotInTargetFolder.Dock = System.Windows.Forms.DockStyle.Fill
					AddSaveViewCommand(_vaultBrowserAttachmentsNotInTargetFolder)

					AddDeleteCommand(_vaultBrowserAttachmentsNotInTargetFolder)

					AddHandler _vaultBrowserAttachmentsNotInTargetFolder.GetContextMenu,
					Sub(getContextSender As Object, getContextMenuArguments As Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency.GetContextMenuArgs)
						Dim extractToFolder = New Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem($"Move to '{Configuration.AttachmentTargetFolder?.FullName}'", Nothing, Nothing) With {
							.OnExecute =
							Sub(sender As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem, state As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem.MenuItemState)
								If MessageBox.Show($"Warning, all selected files will be moved to '{Configuration.AttachmentTargetFolder?.FullName}', proceed?", "Warning", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
									Try
										' The selection is copied because successful moves remove
										' entries from the grid content during the loop.
										For Each attachmentVaultBrowserEntity In _vaultBrowserAttachmentsNotInTargetFolder.NavigationModel.SelectedContent.ToList
											' Applies the same name-clash check as the parent
											' move, against the configured target folder. A found
											' latest file blocks the move and is logged.
											If VaultService.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({Configuration.AttachmentTargetFolder.FullName & "/" & attachmentVaultBrowserEntity.EntityName}).FirstOrDefault.Id <> -1 Then
												LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Move failed, attachment name already exist in target folder {Configuration.AttachmentTargetFolder.FullName}"))
											Else
												' Moves the master from its current folder into the
												' target folder, then removes it from the grid and
												' logs the new location.
												VaultService.Connection.WebServiceManager.DocumentService.MoveFile(attachmentVaultBrowserEntity.EntityMasterId, attachmentVaultBrowserEntity.ToFileIteration.FolderId, Configuration.AttachmentTargetFolder.Id)
												_vaultBrowserAttachmentsNotInTargetFolder.NavigationModel.RemoveContent(attachmentVaultBrowserEntity.ToSingleArray)
												LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Successfully moved to: {Configuration.AttachmentTargetFolder.FullName}"))
											End If
										Next
									Catch ex As Exception
										' A failure stops the loop. Moves already done remain, and
										' the rest of the selection is not processed.
										ProcessService.ShowErrorMessagebox(ex)
									End Try
								End If
							End Sub
						}
						getContextMenuArguments.AddMenu(extractToFolder, False)
					End Sub

					VaultBrowserAttachmentsNotInTargetFolderWindowsFormsHost.Child = _vaultBrowserAttachmentsNotInTargetFolder
				End If
				Return _vaultBrowserAttachmentsNotInTargetFolder
			End Get
			Set(value As VaultBrowserControl)
				' Rehosts the new browser without adding menus or registering it for view saving.
				_vaultBrowserAttachmentsNotInTargetFolder = value
				VaultBrowserAttachmentsNotInTargetFolderWindowsFormsHost.Child = _vaultBrowserAttachmentsNotInTargetFolder
			End Set
		End Property

		''' <summary>
		''' Saves the browser layout when the user logs out. One shared handler is kept on
		''' VaultService; it is removed when the control unloads and added again when it loads.
		''' </summary>
		Public Sub AddSaveViewCommand(vaultBrowser As VaultBrowserControl)
			' Detaching before attaching means a second registration adds no second subscription.
			' Each logout therefore calls SaveViewStates once, and that call walks every
			' registered browser.
			_saveViewBrowsers.Add(vaultBrowser)
			RemoveHandler VaultService.OnVaultConnetionChanged, AddressOf SaveViewStates
			AddHandler VaultService.OnVaultConnetionChanged, AddressOf SaveViewStates
		End Sub

		''' <summary>
		''' Reacts only to LogOut and ignores every other connection change. Nothing entries in the
		''' list are skipped.
		''' </summary>
		Private Sub SaveViewStates(sender As Object, e As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.ConnectionEventArgs, connectionState As VaultConnectionChange)
			If connectionState <> VaultConnectionChange.LogOut Then Return
			For Each vaultBrowser As VaultBrowserControl In _saveViewBrowsers
				If vaultBrowser IsNot Nothing Then vaultBrowser.SaveViewState()
			Next
		End Sub

		''' <summary>
		''' Adds a confirmed Delete entry to the given browser's context menu. The lambda captures
		''' that browser, so it always acts on that browser's own selection. Each selected file
		''' iteration is deleted unconditionally, removed from the grid and logged.
		''' </summary>
		Public Sub AddDeleteCommand(vaultBrowser As VaultBrowserControl)
			AddHandler vaultBrowser.GetContextMenu,
			Sub(getContextSender As Object, getContextMenuArguments As Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency.GetContextMenuArgs)
				Dim deleteMenuItem = New Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem("Delete", Nothing, Nothing) With {
						.OnExecute =
						Sub(sender As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem, state As Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem.MenuItemState)
							If MessageBox.Show("Warning, all selected files will be deleted, proceed?", "Warning", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
								Try
									' The selection is copied because RemoveContent changes the
									' content being read. On the first failure the loop stops, and
									' earlier deletions remain.
									For Each attachmentVaultBrowserEntity In vaultBrowser.NavigationModel.SelectedContent.ToList
										attachmentVaultBrowserEntity.ToFileIteration.DeleteUnconditional()
										vaultBrowser.NavigationModel.RemoveContent(attachmentVaultBrowserEntity.ToSingleArray)
										LogItems.Add(New AttachmentValidatorFileLogItem(attachmentVaultBrowserEntity, $"Successfully deleted"))
									Next
								Catch ex As Exception
									ProcessService.ShowErrorMessagebox(ex)
								End Try
							End If
						End Sub
				}
				getContextMenuArguments.AddMenu(deleteMenuItem, False)
			End Sub
		End Sub

		''' <summary>
		''' Returns the folders GetFoldersByParentId gives for the scan folder (also deeper levels
		''' when IncludeSubFolders is set), followed by the scan folder itself. A scan folder with
		''' two child folders and no deeper ones yields 3 entries, with the scan folder last. A
		''' folder with no children still yields 1. Configuration.ScanFolder must be set beforehand.
		''' </summary>
		Public Function GetFolders() As IEnumerable(Of Autodesk.Connectivity.WebServices.Folder)
			Dim folders As New List(Of Autodesk.Connectivity.WebServices.Folder)
			Dim newFolders = VaultService.Connection.WebServiceManager.DocumentService.GetFoldersByParentId(Configuration.ScanFolder.Id, Configuration.IncludeSubFolders)
			If newFolders IsNot Nothing AndAlso newFolders.Any Then
				folders.AddRange(newFolders)
			End If
			folders.Add(Configuration.ScanFolder)
			Return folders.ToArray
		End Function

		Private _addParentExtensionCommand As RelayCommand

		Public ReadOnly Property AddParentExtensionCommand As RelayCommand
			Get
				' Returns the cached field when it is set. Otherwise it returns
				' ProcessService.AssignCommand given the field and a new RelayCommand bound to
				' AddParentExtension. Every command property below follows this pattern.
				Return If(_addParentExtensionCommand, ProcessService.AssignCommand(_addParentExtensionCommand, New RelayCommand(AddressOf AddParentExtension)))
			End Get
		End Property

		''' <summary>
		''' Adds the typed text as a checked extension only when the dialog returns OK. The text is
		''' neither trimmed nor checked for duplicates. Matching later uses a case-insensitive
		''' EndsWith, so both ".idw" and "idw" keep "Part.IDW".
		''' </summary>
		Public Sub AddParentExtension()
			Dim dlg = DialogService.GetStringFromUser("Enter extension", Nothing)
			If dlg.result = DialogResult.OK Then
				Configuration.ParentExtensions.Add(New Models.Extension(dlg.input) With {.IsChecked = True})
			End If
		End Sub

		Private _removeParentExtensionCommand As RelayCommand

		Public ReadOnly Property RemoveParentExtensionCommand As RelayCommand
			Get
				Return If(_removeParentExtensionCommand, ProcessService.AssignCommand(_removeParentExtensionCommand, New RelayCommand(AddressOf RemoveParentExtension)))
			End Get
		End Property

		Public Sub RemoveParentExtension()
			' Does nothing when no extension is selected.
			If SelectedParentExtension Is Nothing Then Return
			Configuration.ParentExtensions.Remove(SelectedParentExtension)
		End Sub

		Private _selectScanFolderCommand As RelayCommand

		Public ReadOnly Property SelectScanFolderCommand As RelayCommand
			Get
				Return If(_selectScanFolderCommand, ProcessService.AssignCommand(_selectScanFolderCommand, New RelayCommand(AddressOf SelectScanFolder)))
			End Get
		End Property

		''' <summary>
		''' Resolves the browsed entity's iteration id to a web-service Folder. Cancelling the
		''' browse leaves ScanFolder unchanged.
		''' </summary>
		Public Sub SelectScanFolder()
			Dim selectedFolder = VaultService.BrowseFolder
			If selectedFolder Is Nothing Then Return
			Configuration.ScanFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(selectedFolder.EntityIterationId)
		End Sub

		Private _startValidationCommand As RelayCommand

		Public ReadOnly Property StartValidationCommand As RelayCommand
			Get
				Return If(_startValidationCommand, ProcessService.AssignCommand(_startValidationCommand, New RelayCommand(AddressOf StartValidation)))
			End Get
		End Property

		''' <summary>
		''' Runs on the calling thread and keeps the UI responsive through ProcessService.DoEvents
		''' once per folder and once per file. Cancellation is only noticed before each parent file.
		''' Each parent that passes ParentConditionLists goes through these steps in order:
		''' misplaced reports, hide, show, state filter, revision filter, then the extension check
		''' that may queue jobs.
		''' </summary>
		Public Sub StartValidation()
			' Cleared first so that a cancel from an earlier run or an unload does not stop this
			' run at once.
			CancelValidation = False
			Status = $"Validating using configuration: '{Configuration.DisplayName}'"
			' The guard runs before GetFolders, which reads ScanFolder.Id.
			If Configuration.ScanFolder Is Nothing Then
				MessageBox.Show("No scan folder set, command aborted", "No scan folder set", MessageBoxButton.OK, MessageBoxImage.Error)
				Return
			End If
			Dim numberOfJobs As Integer = 0
			Dim numberOfMisplaced As Integer = 0
			Dim numberOfVisibilityChanges As Integer = 0

			JobStatus = $"Jobs queued: {numberOfJobs} "
			MisplacedStatus = $"Number of misplaced: {numberOfJobs} "
			VisibilityStatus = $"Number of visibility changes: {numberOfVisibilityChanges} "
			' Only checked extensions take part. With none checked, no filter is applied and every
			' file in a folder is a candidate parent.
			Dim parentExtensions = Configuration.ParentExtensions.Where(Function(x) x.IsChecked).ToArray()

			Dim processedFolders As Integer = 0
			' Gives the denominator shown in the folder status, for example "Scanned folders:
			' 2/3".
			Dim scanFolders = GetFolders()
			Dim validationAborted As Boolean = False

			For Each rootFolder In scanFolders
				Try
					processedFolders += 1
					ProcessService.DoEvents
					Dim filesInFolder As New List(Of Autodesk.Connectivity.WebServices.File)
					' The False argument is the API's includeHidden flag, so hidden files are not
					' scanned as parents. Subfolders are separate entries from GetFolders, so only
					' this folder's files are read here.
					Dim newFiles = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(rootFolder.Id, False)
					If newFiles IsNot Nothing AndAlso newFiles.Any Then
						filesInFolder.AddRange(newFiles)
					End If

					Dim processedFilesInFolder As Integer = 0
					FolderStatus = $"Scanned folders: {processedFolders}/{scanFolders.Count}"
					If filesInFolder IsNot Nothing AndAlso filesInFolder.Any Then

						If parentExtensions.Any Then
							' Keeps files whose upper-cased name ends with any checked extension.
							' With ".idw" checked, "Part.IDW" stays and "Part.ipt" is removed.
							filesInFolder.RemoveAll(Function(x) Not parentExtensions.Any(Function(x2) x.Name.ToUpper.EndsWith(x2.Value.ToUpper)))
						End If

						' The filesInFolder.Count used in the file status is the count after
						' filtering.
						For Each parentFileIteration In filesInFolder.ToFileIterations
							Try
								Dim attachments As List(Of FileIteration)
								processedFilesInFolder += 1
								FileStatus = $"Scanned files in current folder: {processedFilesInFolder}/{filesInFolder.Count}"
								ProcessService.DoEvents()
								' Breaks out of this folder's file loop. validationAborted then
								' breaks the folder loop as well, and the final status line is
								' still written.
								If CancelValidation Then
									validationAborted = True
									Exit For
								End If
								' Parents that fail their condition lists are skipped entirely: no
								' reports, no visibility changes and no jobs.
								If VaultService.ValidateConditions(parentFileIteration, Configuration.ParentConditionLists) Then
									' Only DesignVisualization attachments are kept. Other
									' attached files are never reported, never change visibility
									' and never satisfy the extension check.
									attachments = VaultService.GetFileAttachments(parentFileIteration.ToSingleArray, True).ToList
									attachments.RemoveAll(Function(x) x.FileClassification <> FileClassification.DesignVisualization)

									' Each attachment outside the parent's folder is appended to
									' the parent-folder browser, which is built on its first use
									' here. The misplaced count grows once per parent that
									' references such an attachment.
									If Configuration.ReportAttachmentsNotInParentFolder Then
										For Each attachment In attachments
											If attachment.FolderId = parentFileIteration.FolderId Then
												'Yes, this file is in the same folder as the parent
											Else
												'No, this file is not in the same folder as the parent
												VaultBrowserAttachmentsNotInParentFolder.NavigationModel.AddContent(attachment.ToSingleArray)
												numberOfMisplaced += 1
												MisplacedStatus = $"Number of misplaced: {numberOfMisplaced} "
											End If
										Next
									End If

									' Shares the misplaced counter with the parent-folder check,
									' so an attachment outside both folders adds 2. This option
									' needs AttachmentTargetFolder to be set.
									If Configuration.ReportAttachmentsNotInTargetFolder Then
										For Each attachment In attachments
											If attachment.FolderId = Configuration.AttachmentTargetFolder.Id Then
												'Yes, this file is in the same folder as the target
											Else
												'No, this file is not in the same folder as the target
												VaultBrowserAttachmentsNotInTargetFolder.NavigationModel.AddContent(attachment.ToSingleArray)
												numberOfMisplaced += 1
												MisplacedStatus = $"Number of misplaced: {numberOfMisplaced} "
											End If
										Next
									End If

									' Hides attachments that are visible and meet
									' MakeAttachmentHiddenConditionLists. Checked-out files are
									' only logged. Other files are downloaded to the work folder
									' with forced overwrite, checked out, and checked in again
									' with DesignVisualization and the hidden argument True, which
									' produces a new iteration.
									If Configuration.MakeAttachmentHidden Then
										Dim attachmentsRecentlyVisibilityChanged As New List(Of FileIteration)
										For Each attachment In attachments
											If attachment.IsHidden OrElse Not VaultService.ValidateConditions(attachment, Configuration.MakeAttachmentHiddenConditionLists) Then
												'OK, no visibility change to be made
											Else
												If attachment.IsCheckedOut Then
													LogItems.Add(New AttachmentValidatorFileLogItem(attachment, $"Unable to change document visibility to hidden, file checked out"))
												Else
													VaultService.DownloadFile(attachment, Nothing, Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll)
													' Reassigning attachment to the checkout result
													' makes the checkin, the log entry and the refresh
													' list below use the checked-out iteration.
													attachment = VaultService.Connection.WebServiceManager.DocumentService.CheckoutFile(attachment.EntityIterationId, CheckoutFileOptions.Master, Environment.MachineName, VaultService.WorkFolder, "check out for update document visibility to hidden", New ByteArray).ToFileIteration
													attachment = VaultService.Connection.FileManager.CheckinFile(attachment, "Change document visibility to hidden", False, Nothing, Nothing, False, Nothing, FileClassification.DesignVisualization, True, attachment.ToWorkFolderFullName.ToFilePathAbsolute)
													LogItems.Add(New AttachmentValidatorFileLogItem(attachment, $"Change document visibility to hidden"))
													attachmentsRecentlyVisibilityChanged.Add(attachment)
													numberOfVisibilityChanges += 1
													VisibilityStatus = $"Number of visibility changes: {numberOfVisibilityChanges} "
												End If
											End If
										Next

										'Do not process hidden anymore
										For Each attachment In attachmentsRecentlyVisibilityChanged
											'Refresh entity
											Dim match = attachment
											' Replaces the stale entry, matched by master id and
											' folder, with the checked-in iteration. This lets the
											' visible step and the later filters see the updated
											' IsHidden flag. Replaced entries move to the end of
											' the list.
											attachments.RemoveAll(Function(x) x.EntityMasterId = match.EntityMasterId AndAlso x.FolderId = match.FolderId)
											attachments.Add(attachment)
										Next
									End If

									' Mirrors the hide step. Hidden attachments that meet
									' MakeAttachmentVisibleConditionLists are checked in with the
									' hidden argument False. Because this step runs after the hide
									' step on the refreshed list, an attachment hidden a moment
									' ago is shown again in the same pass if it meets the visible
									' conditions.
									If Configuration.MakeAttachmentVisible Then
										Dim attachmentsRecentlyVisibilityChanged As New List(Of FileIteration)
										For Each attachment In attachments
											If Not attachment.IsHidden OrElse Not VaultService.ValidateConditions(attachment, Configuration.MakeAttachmentVisibleConditionLists) Then
												'OK, no visibility change to be made
											Else
												If attachment.IsCheckedOut Then
													LogItems.Add(New AttachmentValidatorFileLogItem(attachment, $"Unable to change document visibility to visible, file checked out"))
												Else
													VaultService.DownloadFile(attachment, Nothing, Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll)
													attachment = VaultService.Connection.WebServiceManager.DocumentService.CheckoutFile(attachment.EntityIterationId, CheckoutFileOptions.Master, Environment.MachineName, VaultService.WorkFolder, "check out for document visibility to visible", New ByteArray).ToFileIteration
													attachment = VaultService.Connection.FileManager.CheckinFile(attachment, "Change document visibility to visible", False, Nothing, Nothing, False, Nothing, FileClassification.DesignVisualization, False, attachment.ToWorkFolderFullName.ToFilePathAbsolute)
													LogItems.Add(New AttachmentValidatorFileLogItem(attachment, $"Change document visibility to visible"))
													attachmentsRecentlyVisibilityChanged.Add(attachment)
													numberOfVisibilityChanges += 1
													VisibilityStatus = $"Number of visibility changes: {numberOfVisibilityChanges} "
												End If
											End If
										Next

										For Each attachment In attachmentsRecentlyVisibilityChanged
											'Refresh entity
											Dim match = attachment
											' Swaps in the checked-in iteration, as in the hide
											' step, so the state and revision filters compare
											' current data.
											attachments.RemoveAll(Function(x) x.EntityMasterId = match.EntityMasterId AndAlso x.FolderId = match.FolderId)
											attachments.Add(attachment)
										Next
									End If

									If Configuration.ValidateState Then
										' Drops attachments whose state differs from the parent's.
										' Only attachments that pass here reach the revision
										' filter and the extension check.
										attachments.RemoveAll(Function(x) Not VaultService.IsSameState(parentFileIteration, x, Nothing))
									End If

									If Configuration.ValidateRevision Then
										attachments.RemoveAll(Function(x) Not VaultService.IsSameRevision(parentFileIteration, x))
									End If

									' Queues jobs when any checked attachment extension has no
									' matching remaining attachment. Example: with ".pdf" and
									' ".dwf" checked and only "A.pdf" left, ".dwf" is unmatched,
									' so Configuration.Jobs are queued for the parent. With no
									' extensions checked, All returns True and nothing is queued.
									If Not Configuration.AttachmentExtensions.All(Function(x) Not x.IsChecked OrElse attachments.Any(Function(x2) x2.EntityName.ToUpper.EndsWith(x.Value.ToUpper))) Then
										' Each job returned is counted and logged against the
										' parent, using its Typ.
										Dim newJobs = VaultService.QueueJobs(parentFileIteration, Configuration.Jobs, Nothing, -1, -1, -1, -1, VaultService.VaultUserName)
										For Each job In newJobs
											numberOfJobs += 1
											JobStatus = $"Jobs queued: {numberOfJobs} "
											LogItems.Add(New AttachmentValidatorFileLogItem(parentFileIteration, $"Queued job '{job.Typ}'"))
										Next
									End If
								End If
							Catch ex As Exception
								' A failure on one file is logged and shown, then sets
								' validationAborted, which ends the whole run. Later files and
								' folders are not scanned.
								LogItems.Add(New AttachmentValidatorFileLogItem(parentFileIteration, $"Exception, process aborted: {ex.Message}"))
								ProcessService.ShowErrorMessagebox(ex)
								validationAborted = True
								Exit For
							End Try
						Next
						If validationAborted Then Exit For
					End If
				Catch ex As Exception
					' Failures outside the per-file block, such as listing a folder's files, also
					' end the run, and the folder itself is logged.
					LogItems.Add(New AttachmentValidatorFileLogItem(rootFolder.ToFolder, $"Exception, process aborted: {ex.Message}"))
					ProcessService.ShowErrorMessagebox(ex)
					Exit For
				End Try
			Next
			' Also written after a cancel or an error. Only the early return for a missing scan
			' folder skips this line.
			Status = $"Validation done using configuration: '{Configuration.DisplayName}'"
		End Sub

		Private _cancelValidationCommand As RelayCommand

		Public ReadOnly Property CancelValidationCommand As RelayCommand
			Get
				Return If(_cancelValidationCommand, ProcessService.AssignCommand(_cancelValidationCommand, New RelayCommand(AddressOf CancelValidationSub)))
			End Get
		End Property

		Public Sub CancelValidationSub()
			' Only sets the flag. StartValidation stops before its next parent file.
			CancelValidation = True
		End Sub

		Private _browseScanFolderCommand As RelayCommand

		Public ReadOnly Property BrowseScanFolderCommand As RelayCommand
			Get
				Return If(_browseScanFolderCommand, ProcessService.AssignCommand(_browseScanFolderCommand, New RelayCommand(AddressOf BrowseScanFolder)))
			End Get
		End Property

		''' <summary>
		''' Same flow as SelectScanFolder, offered through a second command. A cancelled browse
		''' leaves ScanFolder as it was.
		''' </summary>
		Public Sub BrowseScanFolder()
			Dim selectedFolder = VaultService.BrowseFolder
			If selectedFolder Is Nothing Then Return
			Configuration.ScanFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(selectedFolder.EntityIterationId)
		End Sub

		Private _browseAttachmentTargetFolderCommand As RelayCommand

		Public ReadOnly Property BrowseAttachmentTargetFolderCommand As RelayCommand
			Get
				Return If(_browseAttachmentTargetFolderCommand, ProcessService.AssignCommand(_browseAttachmentTargetFolderCommand, New RelayCommand(AddressOf BrowseAttachmentTargetFolder)))
			End Get
		End Property

		''' <summary>
		''' Sets the folder that the not-in-target report compares against and that the target
		''' browser's move entry uses. A cancelled browse changes nothing.
		''' </summary>
		Public Sub BrowseAttachmentTargetFolder()
			Dim selectedFolder = VaultService.BrowseFolder
			If selectedFolder Is Nothing Then Return
			Configuration.AttachmentTargetFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(selectedFolder.EntityIterationId)
		End Sub

		Private _clearLogCommand As RelayCommand

		Public ReadOnly Property ClearLogCommand As RelayCommand
			Get
				Return If(_clearLogCommand, ProcessService.AssignCommand(_clearLogCommand, New RelayCommand(AddressOf ClearLog)))
			End Get
		End Property

		''' <summary>
		''' Empties the log and the content of both browsers. Reading the browser properties here
		''' builds a browser if it does not exist yet, which also registers it for view saving. The
		''' Content checks skip RemoveContent when a grid is already empty.
		''' </summary>
		Public Sub ClearLog()
			LogItems.Clear()
			If VaultBrowserAttachmentsNotInParentFolder.NavigationModel.Content IsNot Nothing AndAlso VaultBrowserAttachmentsNotInParentFolder.NavigationModel.Content.Any Then VaultBrowserAttachmentsNotInParentFolder.NavigationModel.RemoveContent(VaultBrowserAttachmentsNotInParentFolder.NavigationModel.Content)
			If VaultBrowserAttachmentsNotInTargetFolder.NavigationModel.Content IsNot Nothing AndAlso VaultBrowserAttachmentsNotInTargetFolder.NavigationModel.Content.Any Then VaultBrowserAttachmentsNotInTargetFolder.NavigationModel.RemoveContent(VaultBrowserAttachmentsNotInTargetFolder.NavigationModel.Content)
		End Sub

		Private _exportLogCommand As RelayCommand

		Public ReadOnly Property ExportLogCommand As RelayCommand
			Get
				Return If(_exportLogCommand, ProcessService.AssignCommand(_exportLogCommand, New RelayCommand(AddressOf ExportLog)))
			End Get
		End Property

		''' <summary>
		''' Each log item becomes one line through its ToString, with fields separated by
		''' semicolons. FileService.SaveList is given the lines and the ".csv" extension, and the
		''' entries keep the order in which they were logged.
		''' </summary>
		Public Sub ExportLog()
			Dim content As New List(Of String)
			For Each logItem In LogItems
				content.Add(logItem.ToString)
			Next
			FileService.SaveList(content, ".csv")
		End Sub

	End Class
End Namespace
