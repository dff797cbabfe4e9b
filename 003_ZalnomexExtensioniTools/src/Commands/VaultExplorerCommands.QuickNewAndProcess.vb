' Registers and handles custom Vault Explorer commands and detail tabs that are driven by the
' active local profile configuration. The Create* routines build command sites, buttons and tabs
' from that configuration and record each command item against its configured entry in shared
' dictionaries. The handlers later find that entry by matching the clicked sender to a stored
' command item, then open dialogs, launch processes or fill tab controls for the selected entity.
' Errors in most handlers are caught and passed to ShowError, or shown in a message box, rather
' than being propagated.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Resources.Views.Controls
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.Views.Windows
Imports System.Windows

Namespace Commands
	Partial Public Class VaultExplorerCommands
		Inherits VaultExplorerCommandsBase

#Region "QuickNew"

		Public Sub QuickNewFolderDialog(sender As Object, e As CommandItemEventArgs)

			Dim iEntity = VaultService.GetSelectedEntity(e)
			Dim _newFolderDialog = New QuickNewFolderWindow
			' The selected entity is converted with ToFolder, so this path expects a folder
			' selection, and the dialog's status shows that folder's full path.
			_newFolderDialog.ViewModel.Status = iEntity.ToFolder().FullName

			_newFolderDialog.ShowDialog()
			' A folder is created only when the dialog reports Ok; any other result leaves the
			' selection and location unchanged.
			If _newFolderDialog.ViewModel.DialogResult = DialogResult.Ok Then _
				CreateNewFolder(_newFolderDialog, iEntity, e)

		End Sub

		Public Sub QuickNew(sender As Object, e As CommandItemEventArgs)
			Try
				Dim iEntity = VaultService.GetSelectedEntity(e)
				' The configured entry is found by reference identity between the clicked command
				' item and the dictionary keys; if nothing matches, First throws and the error
				' goes to ShowError.
				Dim _quickNew = _quickNewCommandItems.First(Function(x) x.Key Is sender).Value
				Dim _folders = VaultService.Connection.WebServiceManager.DocumentService.GetFoldersByParentId(CLng(VaultService.Connection.FolderManager.RootFolder.Id), False)

				Select Case True
					Case TypeOf _quickNew Is QuickNewFile
						Dim _quickNewFile As QuickNewFile = _quickNew
						Dim _newFileDialog = New QuickNewFileWindow
						' The folder picker's start folders are the full paths of the root
						' folder's direct children, as returned by GetFoldersByParentId with
						' recursion off.
						Dim _startFolderPaths = _folders.Select(Function(x) x.FullName).ToArray()
						_newFileDialog.SelectFolderControl.ViewModel.StartFolderPaths = _startFolderPaths
						_newFileDialog.SelectFolderControl.ViewModel.AddStartFolders(_startFolderPaths)
						' The template is loaded as the latest version of the configured master
						' id, so the newest revision is always offered.
						Dim file = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(_quickNewFile.Template.MasterId)
						_newFileDialog.QuickNewFileTemplateCombobox.FileCombobox.ViewModel.AddFiles(file.ToSingleArray())
						' The template is picked by master id from the single file loaded by
						' that master id.
						_newFileDialog.QuickNewFileTemplateCombobox.FileCombobox.ViewModel.SelectedEntity = _newFileDialog.QuickNewFileTemplateCombobox.FileCombobox.ViewModel.Entities.First(Function(x) x.Entity.EntityMasterId = _quickNewFile.Template.MasterId)
						' Numbering scheme and category are preset by name from the configuration,
						' so a renamed scheme or category in Vault will not match the preset.
						_newFileDialog.QuickNewFileNumberingSchemeCombobox.NumberingSchemeCombobox.ViewModel.SelectedSchemeName = _quickNewFile.NumberingSchemeName
						_newFileDialog.QuickNewFileCategoryCombobox.CategoryCombobox.ViewModel.SelectedCategoryName = _quickNewFile.Category.Name
						' The path is loaded before the selected folder is set so the picker can
						' locate the selected entity in its loaded tree.
						_newFileDialog.SelectFolderControl.ViewModel.LoadPath(iEntity, True)
						_newFileDialog.SelectFolderControl.ViewModel.SelectedFolder = iEntity
						_newFileDialog.ViewModel.EditProperties = _quickNewFile.EditProperties
						_newFileDialog.ViewModel.PartNumberPropertyDefinition = _quickNewFile.PartNumberPropertyDefinition

						CreateNewDocument(_newFileDialog, iEntity, e)
					Case TypeOf _quickNew Is QuickNewFolder
						Dim _quickNewFolder As QuickNewFolder = _quickNew
						Dim _newFolderDialog = New QuickNewFolderWindow
						_newFolderDialog.QuickNewFolderNumberingSchemeCombobox.NumberingSchemeCombobox.ViewModel.SelectedSchemeName = _quickNewFolder.NumberingSchemeName
						_newFolderDialog.QuickNewFolderCategoryCombobox.CategoryCombobox.ViewModel.SelectedCategoryName = _quickNewFolder.Category.Name
						_newFolderDialog.ViewModel.EditProperties = _quickNewFolder.EditProperties
						CreateNewFolder(_newFolderDialog, iEntity, e)
					Case Else
						' Any other configured subtype reaches here and is reported through
						' ShowError.
						Throw New Exception("Type of quicknew unknown")
				End Select
			Catch ex As Exception
				ShowError(ex)
			End Try
		End Sub

		Public Sub CreateNewFolder(newfolderDialog As QuickNewFolderWindow, selectedFolder As IEntity, e As CommandItemEventArgs)
			Dim newFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder = Nothing
			Try
				' Failures are shown to the user and not rethrown; the Finally block still runs
				' and sets the navigation target from whatever newFolder holds.
				newFolder = newfolderDialog.ViewModel.CreateFolder(selectedFolder)
			Catch ex As Exception
				MessageBox.Show($"Error create new folder: {ex.Message.ToErrorDescription()}", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
			Finally
				e.Context.GoToLocation = VaultService.GotToLocation(newFolder)
			End Try
		End Sub

		Public Sub CreateNewDocument(newfileDialog As QuickNewFileWindow, selectedFolder As IEntity, e As CommandItemEventArgs)
			Try
				Dim _newFile = newfileDialog.ViewModel.CreateDocument()
				' When the view model returns Nothing, the current location is left unchanged.
				If _newFile Is Nothing Then Return
				e.Context.GoToLocation = VaultService.GotToLocation(_newFile)
			Catch ex As Exception
				MessageBox.Show($"Error create new file: {ex.Message.ToErrorDescription()}", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
			End Try
		End Sub

#End Region

#Region "QuickProcess"

		Private Sub CreateQuickProcesses()
			If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.QuickProcess.QuickProcessMenuContainers.Any() Then
				'Reverse collection for correct menu order
				For Each _quickprocessmenucontainer In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.QuickProcess.QuickProcessMenuContainers.Reverse()
					'Only add if active checkbox is checked
					If _quickprocessmenucontainer.IsActive Then
						' One command site is built for each checked entity class of each active
						' container, so a container with FILE and ITEM checked produces two sites.
						For Each _entityclass In _quickprocessmenucontainer.EntityClasses
							'Only add if classid is checked
							If _entityclass.ClassIdChecked Then
								'Add entityclass as new menu eg. File
								Dim _commandSite = New CommandSite(String.Format("{0}.{1}", _entityclass.ClassId, _quickprocessmenucontainer.Id), _quickprocessmenucontainer.DisplayName) With {.DeployAsPulldownMenu = _quickprocessmenucontainer.DeployAsPulldownMenu}
								' The site id combines class and container id, e.g. class "FILE"
								' and container id 7 give "FILE.7"; a class id not in this list
								' leaves Location at its default.
								Select Case _entityclass.ClassId
									Case Is = "FILE" : _commandSite.Location = CommandSiteLocation.FileContextMenu
									Case Is = "ITEM" : _commandSite.Location = CommandSiteLocation.ItemContextMenu
									Case Is = "FLDR" : _commandSite.Location = CommandSiteLocation.FolderContextMenu
									Case Is = "CO" : _commandSite.Location = CommandSiteLocation.ChangeOrderContextMenu
								End Select

								For Each _quickprocess In _quickprocessmenucontainer.QuickProcesses
									' Entries that are not QuickProcessBase are skipped without
									' any message.
									If TypeOf (_quickprocess) Is QuickProcessBase Then
										Dim _executemenuitem = CType(_quickprocess, QuickProcessBase)
										'Only add if active checkbox is checked
										If _executemenuitem.IsActive Then
											'Add executemenuitem as new command eg. Launch Notepad
											Dim _commandItem = New CommandItem(String.Format("{0}.{1}", _entityclass.ClassId, _executemenuitem.Id), _executemenuitem.DisplayName) With {.NavigationTypes = _entityclass.ClassId.ToSelectionTypeId().ToSingleArray(), .Image = _executemenuitem.Icon.ToImage(16, 16)}
											' The command id uses the class id and the process id,
											' so the same process under two classes becomes two
											' distinct commands, each shown only for that class's
											' selection type.
											_commandSite.AddCommand(_commandItem)
											'Save menu item with execute command
											_quickProcessCommandItems.Add(_commandItem, _executemenuitem)
										End If
									End If
								Next
								' The site is registered with the loader even when no active
								' process was added to it.
								VaultExplorer.Loader.AddSite(_commandSite, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
							End If
						Next
					End If
				Next
			End If
		End Sub

		Public Sub QuickProcess(sender As Object, e As CommandItemEventArgs)
			Try
				Dim iEntity = VaultService.GetSelectedEntity(e)
				Dim _quickProcess = _quickProcessCommandItems.First(Function(x) x.Key Is sender).Value

				' Only the QuickProcess subtype can be launched; other QuickProcessBase subtypes
				' end in the exception below.
				If TypeOf _quickProcess Is QuickProcess Then
					Dim _quickProcess2 As QuickProcess = _quickProcess
					' Both the executable path and the optional arguments are resolved from their
					' schemes against the selected entity.
					Dim _filepath = PathSchemeService.GetPathByPathScheme(_quickProcess2.PathScheme, iEntity)
					' Disposing the Process object only releases its handle; the started program
					' keeps running after the Using block ends.
					Using _process = New Process
					Dim _processStartInfo = New ProcessStartInfo
					_processStartInfo.WindowStyle = _quickProcess2.WindowStyle
					_processStartInfo.FileName = _filepath
					' With no argument scheme, the process starts without arguments.
					If _quickProcess2.ArgumentScheme IsNot Nothing Then _processStartInfo.Arguments = PathSchemeService.GetPathByPathScheme(_quickProcess2.ArgumentScheme, iEntity)
					_process.StartInfo = _processStartInfo
					_process.Start()
					End Using
				Else
					Throw New Exception("Type of quickprocess unknown")
				End If
			Catch ex As Exception
				ShowError(ex)
			End Try
		End Sub

#End Region

#Region "ManageConfiguration"
		Private Sub CreateManageConfiguration()
			' The configuration button is placed on the Tools menu.
			VaultExplorer.Loader.AddButton(_manageConfigurationCommandItem, {CommandSiteLocation.ToolsMenu}, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
		End Sub

		Private Sub ManageConfiguration(sender As Object, e As CommandItemEventArgs)
			Dim manageConfigrationWindow = New iToolsConfigurationWindow
			' Show opens the configuration window modeless, unlike the About window, which blocks
			' with ShowDialog.
			manageConfigrationWindow.Show()
		End Sub
#End Region

#Region "About"
		Private Sub CreateAbout()
			VaultExplorer.Loader.AddButton(_aboutCommandItem, {CommandSiteLocation.ToolsMenu}, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
		End Sub

		Private Sub About(sender As Object, e As CommandItemEventArgs)
			Dim aboutWindow = New iToolsAboutWindow
			aboutWindow.ShowDialog()
		End Sub
#End Region

#Region "UsesWhereUsed"

		Private Sub CreateUsesWhereUsedTabs()
			' Both the file and item tabs are registered only when the profile's general setting
			' enables them.
			If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableUsesWhereUsed Then
				VaultExplorer.Loader.AddTab(_usesWhereUsedFileDetailPaneTab, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
				VaultExplorer.Loader.AddTab(_usesWhereUsedItemDetailPaneTab, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
			End If
		End Sub

		Private Sub UsesWhereUsedTabSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
			Try
				Dim iEntity As IEntity = VaultService.GetSelectedEntity(e)
				' A selection that yields no entity leaves the tab's current content untouched.
				If iEntity Is Nothing Then Return
				Dim _tab = CType(e.Context.UserControl, WpfHostControl)
				' The relations control is created once per tab on first selection and reused
				' afterwards, so later selections only reload it.
				If _tab.ElementHost.Child Is Nothing Then
					Dim _usesWhereUsedControl = New EntityRelationsControl
					_tab.LoadControl(_usesWhereUsedControl)
				End If
				CType(_tab.ElementHost.Child, EntityRelationsControl).Load(iEntity)

			Catch ex As Exception
				ShowError(ex)
			End Try
		End Sub
#End Region

#Region "UsesFilter"
		Private Sub CreateUsesFilterTabs()
			If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.UsesFilter.UsesFilterMenuContainers.Any() Then
				'Reverse collection for correct menu order
				For Each _usesfiltermenucontainer In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.UsesFilter.UsesFilterMenuContainers.Reverse()
					'Only add if active checkbox is checked
					If _usesfiltermenucontainer.IsActive Then
						For Each _entityclass In _usesfiltermenucontainer.EntityClasses
							'Only add if classid is checked
							If _entityclass.ClassIdChecked Then

								' One tab is created per checked entity class, with id
								' "<ClassId>.<containerId>" and a selection type built from the
								' class id and its internal id.
								Dim _detailPaneTab = New DetailPaneTab($"{_entityclass.ClassId}.{_usesfiltermenucontainer.Id}", _usesfiltermenucontainer.DisplayName, _entityclass.ClassId.ToSelectionTypeId(_entityclass.InternalId), HostControl.GetType())

								Dim _usesFilterTabFileControl = New UsesFilterTabFileControl
								Dim _usesFilterTabItemControl = New UsesFilterTabItemControl
								Dim _usesFilterTabFolderControl = New UsesFilterTabFolderControl

								' Filters are sorted into the file, item or folder control by
								' their concrete type; a filter of another type is added to none
								' of them.
								For Each _usesfilter In _usesfiltermenucontainer.UsesFilters
									If TypeOf (_usesfilter) Is UsesFilterBase Then
										Dim _maintab = CType(_usesfilter, UsesFilterBase)
										'Only add if active checkbox is checked
										If _maintab.IsActive Then

											If TypeOf (_usesfilter) Is UsesFilterBase Then
												Dim _usesFilterBase = CType(_usesfilter, UsesFilterBase)
												' Each active filter receives the profile's job
												' queuer and attachment collector containers before
												' its view model is created.
												_usesFilterBase.JobQueuerMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.JobQueuer.JobQueuerMenuContainers
												_usesFilterBase.AttachmentCollectorMenuContainers = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.Attachment.AttachmentCollectorMenuContainers
											End If

											If TypeOf (_usesfilter) Is UsesFilterFolder Then
												_usesFilterTabFolderControl.ViewModel.Tabs.Add(New UsesFilterTabFolderViewModel(_usesFilterTabFolderControl, CType(_maintab, UsesFilterFolder)))
											ElseIf TypeOf (_usesfilter) Is UsesFilterFile Then
												_usesFilterTabFileControl.ViewModel.Tabs.Add(New UsesFilterTabFileViewModel(_usesFilterTabFileControl, CType(_maintab, UsesFilterFile)))
											ElseIf TypeOf (_usesfilter) Is UsesFilterItem Then
												_usesFilterTabItemControl.ViewModel.Tabs.Add(New UsesFilterTabItemViewModel(_usesFilterTabItemControl, CType(_maintab, UsesFilterItem)))
											End If
										End If
									End If
								Next

								' Only one control is stored per tab, checked in file, item,
								' folder order; e.g. a container with both file and item filters
								' keeps only the file control.
								If _usesFilterTabFileControl.ViewModel.Tabs.Any() Then _usesFilters.Add(_detailPaneTab, _usesFilterTabFileControl)
								If _usesFilterTabItemControl.ViewModel.Tabs.Any() AndAlso Not _usesFilters.ContainsKey(_detailPaneTab) Then _usesFilters.Add(_detailPaneTab, _usesFilterTabItemControl)
								If _usesFilterTabFolderControl.ViewModel.Tabs.Any() AndAlso Not _usesFilters.ContainsKey(_detailPaneTab) Then _usesFilters.Add(_detailPaneTab, _usesFilterTabFolderControl)

								' The tab is added to the loader after its control, if any, has
								' been recorded in the tab-to-control dictionary.
								VaultExplorer.Loader.AddTab(_detailPaneTab, Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)
							End If
						Next
					End If
				Next
			End If
		End Sub
#End Region

	End Class
End Namespace
