' Adds Vault Explorer features that show combined item and file data cards and copy files from
' local disc into Vault, either as plain additions to a folder or as attachments to the selected
' entity. LoadDataCard builds a tabbed data card for the selection and, when the local profile
' enables it, adds tabs for the attached item or the item's latest files. CreateAddAttachFromDisc
' registers the attach command on the context menus. AttachFromDisc and AddFromDisc both go
' through AddFiles, which runs the file picker and the naming dialog, uploads each file and
' returns the created Vault files. The dialog's property changes drive Rename, which rebuilds the
' proposed file names.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Xml.Serialization
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common
Imports Zalnomex.Common.Inventor
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Views.Controls
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Models.ViewModels
Imports Zalnomex.Extension.iTools.ViewModels
Imports Zalnomex.Extension.iTools.Views.Controls
Imports Zalnomex.Extension.iTools.Views.Windows


Namespace Commands
    Partial Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase

        ''' <summary>
        ''' Builds a locked data card for the selected entity, adds related entity tabs per entity
        ''' class, hosts the control in the explorer's WPF host and selects the first tab.
        ''' </summary>
        Private Sub LoadDataCard(selectedEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity,
                                 selectedEntityConfiguration As Models.DataCard,
                                 selectionChangedEventArgs As Autodesk.Connectivity.Explorer.Extensibility.SelectionChangedEventArgs)

            Dim DataCardTabControl As New DataCardTabControl

            Dim dataCardTabControlTabItemViewModel = New DataCardTabControlTabItemViewModel(selectedEntity)
            dataCardTabControlTabItemViewModel.DataCard.Configuration = selectedEntityConfiguration
            dataCardTabControlTabItemViewModel.DataCard.SelectionChangedEventArgs = selectionChangedEventArgs
            ' Each tab starts locked; editing is offered only through the edit properties button,
            ' whose visibility is set next.
            dataCardTabControlTabItemViewModel.DataCard.Locked = True
            ' The edit button shows only for an unlocked entity, and for files only when the file
            ' is also not checked out; for non-file classes the checkout test is skipped by
            ' OrElse.
            dataCardTabControlTabItemViewModel.DataCard.EditPropertiesButtonVisible =
                Not selectedEntity.IsLocked() AndAlso
                (selectedEntity.EntityClass.Id <> "FILE" OrElse Not selectedEntity.ToFileIteration.IsCheckedOut)

            ' The selected entity's own tab is added first, so it is the tab chosen at the end of
            ' the method.
            DataCardTabControl.ViewModel.Tabs.Add(dataCardTabControlTabItemViewModel)

            Select Case selectedEntity.EntityClass.Id
                Case "FILE"

                    'Also add first attached item datacard
                    If Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableCombinedItemFileDataCard Then
                        Dim attachedItems = VaultService.Connection.WebServiceManager.ItemService.GetItemsByFileId(selectedEntity.EntityIterationId)

                        ' An extra item tab is added only when exactly one item is attached; zero
                        ' or several attached items add nothing.
                        If Not attachedItems.IsNullOrEmpty AndAlso
                           attachedItems.Count = 1 Then
                            ' Uses the first data card configuration with the ITEM class checked;
                            ' if none exists, Exit Select skips the extra tab but the file tab is
                            ' still hosted below.
                            Dim itemSelectedEntityConfiguration = Services.ConfigurationService.ActiveiToolsVaultProfile.DataCard.DataCards.FirstOrDefault(Function(x) x.EntityClasses.Any(Function(x2) x2.ClassIdChecked AndAlso x2.ClassId = "ITEM"))
                            If itemSelectedEntityConfiguration Is Nothing Then
                                Exit Select
                            End If
                            Dim attachedItemRevision = attachedItems.First.ToItemRevision
                            Dim dataCardTabControlTabItemViewModelItem = New DataCardTabControlTabItemViewModel(attachedItemRevision)
                            dataCardTabControlTabItemViewModelItem.DataCard.Configuration = itemSelectedEntityConfiguration
                            dataCardTabControlTabItemViewModelItem.DataCard.SelectionChangedEventArgs = selectionChangedEventArgs
                            dataCardTabControlTabItemViewModelItem.DataCard.Locked = True
                            dataCardTabControlTabItemViewModelItem.DataCard.EditPropertiesButtonVisible =
                                Not attachedItemRevision.IsLocked
                            DataCardTabControl.ViewModel.Tabs.Add(dataCardTabControlTabItemViewModelItem)
                        End If
                    End If

                Case "ITEM"
                    'Also add latest file version of item
                    If Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableCombinedItemFileDataCard Then
                        ' Each latest file of the item gets its own tab, in the order the service
                        ' returns them, all sharing one FILE data card configuration.
                        Dim attachedLatestItemfiles = VaultService.GetItemLatestFiles((selectedEntity.ToSingleArray))

                        Dim fileSelectedEntityConfiguration = Services.ConfigurationService.ActiveiToolsVaultProfile.DataCard.DataCards.FirstOrDefault(Function(x) x.EntityClasses.Any(Function(x2) x2.ClassIdChecked AndAlso x2.ClassId = "FILE"))
                        ' Without a data card configuration for FILE, no file tabs are added, and
                        ' the item tab alone is shown.
                        If fileSelectedEntityConfiguration Is Nothing Then
                            Exit Select
                        End If

                        For Each file In attachedLatestItemfiles
                            Dim dataCardTabControlTabItemViewModelFile = New DataCardTabControlTabItemViewModel(file)
                            dataCardTabControlTabItemViewModelFile.DataCard.Configuration = fileSelectedEntityConfiguration
                            dataCardTabControlTabItemViewModelFile.DataCard.SelectionChangedEventArgs = selectionChangedEventArgs
                            dataCardTabControlTabItemViewModelFile.DataCard.Locked = True
                            ' The edit button is hidden for a file that is locked or checked out.
                            dataCardTabControlTabItemViewModelFile.DataCard.EditPropertiesButtonVisible = Not file.IsLocked AndAlso
                                Not file.IsCheckedOut
                            DataCardTabControl.ViewModel.Tabs.Add(dataCardTabControlTabItemViewModelFile)
                        Next

                    End If

                ' Folders get only their own tab.
                Case "FLDR"
            End Select


            ' The context's user control is expected to be the WPF host control; the cast fails
            ' for any other control type.
            CType(selectionChangedEventArgs.Context.UserControl, Common.Resources.Views.Controls.WpfHostControl).LoadControl(DataCardTabControl)

            DataCardTabControl.ViewModel.SelectedTab = DataCardTabControl.ViewModel.Tabs.FirstOrDefault
        End Sub

        ''' <summary>
        ''' Registers the attach from disc command only when a local disc profile exists and enables
        ''' the feature; AndAlso keeps the General lookup from running on a missing profile.
        ''' </summary>
        Private Sub CreateAddAttachFromDisc()
            Dim attachFromDiscCommandItem As Autodesk.Connectivity.Explorer.Extensibility.CommandItem
            If Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc IsNot Nothing _
            AndAlso Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableAttachFromDisc Then

                ' One command item is shared across the item, file and change order context menus,
                ' so one click handler serves all three.
                attachFromDiscCommandItem = New Autodesk.Connectivity.Explorer.Extensibility.CommandItem("iTools.AttachFromDiscCommandId",
                                                  "Attach from disc") With {
                                                      .Image = Common.Resources.Icons.Attachment_Black_16x16,
                                                      .ToolbarPaintStyle = 2}

                ' Registers the separate add from disc command item on the folder context menu
                ' inside the same enabled check.
                VaultExplorer.Loader.AddButton(_addFromDiscCommandItem,
                                               New Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation() {Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.FolderContextMenu},
                                               Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)

                VaultExplorer.Loader.AddButton(attachFromDiscCommandItem,
                                            {Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.ItemContextMenu},
                                            Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)

                VaultExplorer.Loader.AddButton(attachFromDiscCommandItem,
                                               {Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.FileContextMenu},
                                               Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)

                VaultExplorer.Loader.AddButton(attachFromDiscCommandItem,
                                               {Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.ChangeOrderContextMenu},
                                               Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)


                ' Keeps every created attach command item in the class-level collection, including
                ' the per custom object ones added below.
                _attachFromDiscCommandItems.Add(attachFromDiscCommandItem)

                'Add From disc command for custom object
                For Each kvp In VaultExplorer.Loader.ExtensionService.Configuration.CustomObjects
                    ' Each custom object type gets its own command whose id ends with the
                    ' dictionary key and whose navigation types are restricted to that custom
                    ' entity type, so it appears only on that type's context menu.
                    Dim customAttachFromDiscCommandItem = New Autodesk.Connectivity.Explorer.Extensibility.CommandItem($"iTools.AttachFromDiscCommandId.{kvp.Key}", "Attach from disc") With {
                        .Image = Common.Resources.Icons.Attachment_Black_16x16,
                        .ToolbarPaintStyle = 2,
                        .NavigationTypes = Zalnomex.Common.Utils.ExtensionMethods.ToSingleArray(Zalnomex.Common.Vault.Utils.ExtensionMethods.ToSelectionTypeId("CUSTENT", kvp.Value))
                    }
                    VaultExplorer.Loader.AddButton(customAttachFromDiscCommandItem,
                                           New Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation() {New Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation(kvp.Value, Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocationType.ContextMenuBar)},
                                           Zalnomex.Common.Extension.Entries.VaultExplorer.Instance)

                    _attachFromDiscCommandItems.Add(customAttachFromDiscCommandItem)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Copies chosen disc files into Vault and attaches them to the selected file, item, change
        ''' order or custom object, refreshing the view only if at least one file was added.
        ''' </summary>
        Public Sub AttachFromDisc(ByVal sender As Object, ByVal e As Autodesk.Connectivity.Explorer.Extensibility.CommandItemEventArgs)

            Dim entity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity = VaultService.GetSelectedEntity(e)

            ' A locked entity aborts before any dialog opens, so nothing is copied or uploaded.
            If entity.IsLocked Then
                Windows.MessageBox.Show($"Entity locked {entity.EntityName}, command aborted", "Entity locked", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            Dim parentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder = Nothing
            ' For a file, its folder becomes the preselected target folder in the dialog; other
            ' entity classes pass Nothing, so no folder is preselected.
            If entity.EntityClass.Id = "FILE" Then
                parentFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(entity.ToFileIteration.FolderId).ToFolder
            End If
            Dim discToVaultCopiedFiles = AddFiles(parentFolder)

            If discToVaultCopiedFiles.Any Then
                Select Case entity.EntityClass.Id
                    Case "FILE"
                        VaultService.UpdateFileAttachments(entity.ToFileIteration, discToVaultCopiedFiles, AttachDetach.Attach)

                    Case "ITEM"
                        VaultService.UpdateItemAttachments(entity.ToItemRevision, discToVaultCopiedFiles, AttachDetach.Attach, False)

                    Case "CO"
                        VaultService.UpdateChangeOrderAttachments(entity.ToChangeOrder, discToVaultCopiedFiles, AttachDetach.Attach)

                    ' Any class id other than FILE, ITEM or CO is treated as a custom object.
                    Case Else 'Custom entities
                        VaultService.UpdateCustomObjectAttachments(entity.ToCustomObject, discToVaultCopiedFiles, AttachDetach.Attach)
                End Select

                e.Context.ForceRefresh = True
            End If

        End Sub

        ''' <summary>
        ''' Adds disc files to the selected folder; if the first new file landed there the view
        ''' refreshes, otherwise the explorer navigates to that file's location.
        ''' </summary>
        Public Sub AddFromDisc(ByVal sender As Object, ByVal e As Autodesk.Connectivity.Explorer.Extensibility.CommandItemEventArgs)

            Dim parentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity = VaultService.GetSelectedEntity(e)

            Dim discToVaultCopiedFiles = AddFiles(parentFolder)

            If discToVaultCopiedFiles.Any Then

                ' The user may change the target folder in the dialog, so the first file's folder
                ' id is compared with the selected folder's id to choose refresh or navigation.
                If discToVaultCopiedFiles.First.ToFileIteration.FolderId = parentFolder.EntityIterationId Then
                    e.Context.ForceRefresh = True
                Else
                    e.Context.GoToLocation = VaultService.GotToLocation(discToVaultCopiedFiles.First.ToFileIteration)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Runs the file picker and naming dialog, then copies, uploads and categorizes each file,
        ''' returning only the files that were created; cancelling either dialog returns an empty
        ''' array.
        ''' </summary>
        Private Function AddFiles(parentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

            Using openFileDialog As New System.Windows.Forms.OpenFileDialog()
            openFileDialog.Multiselect = True

            Dim createVaultFiles = New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

            With openFileDialog
                If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Return Array.Empty(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
                End If

                ' When the Vault option blocks design file check-in from the explorer, a selection
                ' that the shared check reports as Inventor dependent aborts the whole operation.
                If VaultService.Connection.WebServiceManager.DocumentService.GetBlockExplorerDesignFileCheckin() Then
                    'Block addfromdisc for inventor files
                    If UploadFiles.Utils.Merge.AddFromDiscFilesValidat_IsInventorDependent(.FileNames) Then
                        Windows.MessageBox.Show("One or many cadfiles, add cadfiles outside cad-appplication is blocked in vault options",
                            "Command aborted",
                             MessageBoxButton.OK,
                             MessageBoxImage.Error)

                        Return Array.Empty(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
                    End If
                End If

                Dim addFilesDialog = New Zalnomex.Extension.iTools.Views.Windows.AttachFromDiscWindow()
                ' One namer view model is created per picked path, in the order the picker returns
                ' them.
                .FileNames.ToList.ForEach(Sub(f) addFilesDialog.ViewModel.DiscToVaultFileNamers.Add(New Zalnomex.Extension.iTools.ViewModels.DiscToVaultFileNamerViewModel(f)))
                If parentFolder IsNot Nothing Then
                    ' With a known parent folder, the folder control opens that path and expands
                    ' to it.
                    addFilesDialog.SelectFolderControl.ViewModel.AutoExpandSelectSubFolderOnTimeBlock = True
                    addFilesDialog.SelectFolderControl.ViewModel.LoadPath(parentFolder)
                End If

                ' Renaming rules are applied live as the dialog's view model properties change,
                ' through the handler below.
                AddHandler addFilesDialog.ViewModel.PropertyChanged, AddressOf AddAttachFileDialogPropertyChanged

                addFilesDialog.ShowDialog()

                Dim discToVaultCopiedFiles As New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

                If addFilesDialog.ViewModel.DialogResult = Zalnomex.Common.Enums.DialogResult.OK Then
                    For Each discToVaultFileNamer In addFilesDialog.ViewModel.DiscToVaultFileNamers
                        Dim vaultItemFileName = String.Empty


                        ' Manual naming takes the name the user edited; otherwise the numbering
                        ' scheme generates a fresh number for every file.
                        If addFilesDialog.ViewModel.ManualNaming Then
                            vaultItemFileName = discToVaultFileNamer.NewFilename

                        Else
                            vaultItemFileName = addFilesDialog.AttachFromDiscNumberingSchemeCombobox.NumberingSchemeCombobox.ViewModel.GenerateNumber("FILE")
                        End If

                        ' Example: a generated name DOC-0012, original spec.pdf and folder local
                        ' path C:\Work\Proj give C:\Work\Proj\DOC-0012.pdf, keeping the original
                        ' extension.
                        vaultItemFileName = System.IO.Path.Combine(addFilesDialog.SelectFolderControl.ViewModel.SelectedFolderLocalPath,
                                                                   $"{vaultItemFileName}{System.IO.Path.GetExtension(discToVaultFileNamer.CurrentFilename)}")
                        ' The file is copied into the working folder path that mirrors the target
                        ' Vault folder, since the upload reads it from there.
                        Zalnomex.Common.Services.FileService.CreateDir(System.IO.Path.GetDirectoryName(vaultItemFileName), False)
                        Zalnomex.Common.Services.FileService.CopyFile(discToVaultFileNamer.CurrentFullFilename, vaultItemFileName, False)
                        Try
                            ' A Vault file found at that working folder path with an id other than
                            ' -1 means the name already exists in the target folder, so this file
                            ' is rejected by throwing.
                            Dim newVaultFile = VaultService.GetVaultFileByWorkFolderName(vaultItemFileName)
                            If newVaultFile IsNot Nothing AndAlso
                                newVaultFile.Id <> -1 Then
                                Throw New System.Exception($"File {vaultItemFileName} exist in vault target folder {addFilesDialog.SelectFolderControl.ViewModel.SelectedFolder.FullName}")
                            End If

                            ' Uploads the local copy into the selected Vault folder with an empty
                            ' comment, then applies the category chosen in the dialog.
                            Dim createVaultFile = VaultService.Connection.FileManager.AddFile(addFilesDialog.SelectFolderControl.ViewModel.SelectedFolder, String.Empty, Nothing, Nothing, Nothing, Nothing, New FilePathAbsolute(vaultItemFileName))
                            'Set category on file
                            createVaultFile = addFilesDialog.ViewModel.CommitVaultCategory(createVaultFile)

                            ' The working copy is deleted after upload; the original on disc is
                            ' deleted only when that file's delete flag is set.
                            Zalnomex.Common.Services.FileService.DeleteFile(vaultItemFileName)
                            If discToVaultFileNamer.DeleteOriginalFile Then
                                Zalnomex.Common.Services.FileService.DeleteFile(discToVaultFileNamer.CurrentFullFilename)
                            End If

                            createVaultFiles.Add(createVaultFile)

                        Catch ex As System.Exception
                            ' An error on one file is shown and the loop continues with the next,
                            ' so the returned array can hold fewer files than were picked.
                            Autodesk.DataManagement.Client.Framework.Forms.Library.ShowError(ex.Message.ToErrorDescription, "Error add files")

                        End Try
                    Next
                End If
                Return createVaultFiles.ToArray
            End With
            End Using
        End Function

        ''' <summary>
        ''' Rebuilds the proposed names whenever a property whose name contains AddFile changes,
        ''' compared case-insensitively, and pushes the delete original setting to every file when
        ''' that checkbox changes.
        ''' </summary>
        Private Sub AddAttachFileDialogPropertyChanged(sender As Object,
                                                     e As PropertyChangedEventArgs)

            Dim addFileDialog = CType(sender, ViewModels.AttachFromDiscWindowViewModel)

            Select Case True
                ' Select Case True takes the first matching case, so the AddFile test is checked
                ' before the delete test.
                Case e.PropertyName.ToUpper.Contains("AddFile".ToUpper)
                    Rename(addFileDialog, addFileDialog.AddFilePrefixAutoNumberCheckboxIsChecked, addFileDialog.AddFileSuffixAutoNumberCheckboxIsChecked)

                Case e.PropertyName = "DeleteOriginalFileIsChecked"
                    addFileDialog.DiscToVaultFileNamers.ToList().ForEach(Sub(f) f.DeleteOriginalFile = addFileDialog.DeleteOriginalFileIsChecked)
                    Exit Sub
            End Select

        End Sub

        ''' <summary>
        ''' Rebuilds every file's new name as prefix, optional counter, base name with find and
        ''' replace applied, suffix and optional counter, leaving the extension to be added on
        ''' upload.
        ''' </summary>
        Private Sub Rename(newFileDialogViewModel As ViewModels.AttachFromDiscWindowViewModel, autoNumberPrefix As Boolean, autonumberSuffix As Boolean)
            Dim autoIndexPrefix As Object = Nothing
            Dim autoIndexSuffix As Object = Nothing

            For Each attachFile In newFileDialogViewModel.DiscToVaultFileNamers
                ' Both counters start as Nothing; adding 1 makes them 1 on the first file, and
                ' while a counter stays Nothing the concatenation adds no text.
                If autoNumberPrefix Then autoIndexPrefix += 1
                If autonumberSuffix Then autoIndexSuffix += 1

                ' Example: prefix P, prefix numbering on, find and replace empty, suffix empty,
                ' files a.txt and b.txt give P1a and P2b.
                If Not String.IsNullOrWhiteSpace(newFileDialogViewModel.AddFileFindText) Then
                    attachFile.NewFilename = newFileDialogViewModel.AddFilePrefixText & autoIndexPrefix & IO.Path.GetFileNameWithoutExtension(attachFile.CurrentFilename).Replace(newFileDialogViewModel.AddFileFindText, newFileDialogViewModel.AddFileReplaceText) & newFileDialogViewModel.AddFileSuffixText & autoIndexSuffix
                Else
                    attachFile.NewFilename = newFileDialogViewModel.AddFilePrefixText & autoIndexPrefix & IO.Path.GetFileNameWithoutExtension(attachFile.CurrentFilename) & newFileDialogViewModel.AddFileSuffixText & autoIndexSuffix
                End If

            Next
        End Sub

    End Class
End Namespace
