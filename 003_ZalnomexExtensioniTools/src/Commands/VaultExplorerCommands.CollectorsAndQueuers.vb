' Builds Vault Explorer context menus from the active iTools profile and runs their commands, and
' also recreates a folder tree with optional security copying. For each active menu container and
' each checked entity class, one CommandSite is registered, and one CommandItem is added to it for
' each active collector, job queuer or quick-new entry. Each CommandItem is recorded with its
' configured object in a per-feature collection. The click handlers later use the clicked sender
' to look that object up again, so the Create methods must run before any handler can resolve its
' command. The quick-new dialog handler opens a modal window and passes an OK result to
' CreateNewDocument.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace Commands
    Partial Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase

#Region "Folder structure"

        ''' <summary>
        ''' Walks folderStructureToCreate depth-first and creates one folder for each sub-entity
        ''' under currentParentFolder, copying the source's name, library flag and category. The
        ''' root entity itself is not created. Each folder is appended before its children are
        ''' processed, so the list is in pre-order: for A with children B and C, where B has child
        ''' D, the list becomes [B, D, C]. The same list instance is returned.
        ''' </summary>
        Public Function CreateSubFolders(ByRef folderStructureToCreate As Entity, ByRef currentParentFolder As Folder, ByRef createdFolders As List(Of Folder), templateFolder As QuickProjectFolder) As List(Of Folder)
            ' Only the outermost call can see Nothing, because every recursive call passes the
            ' list it was given. ByRef also hands the new list back to the caller's variable.
            If createdFolders Is Nothing Then
                createdFolders = New List(Of Folder)
            End If

            For Each subEntity As Entity In folderStructureToCreate.SubEntities
                ' The web service returns a web-service folder, which is wrapped here as a Folder
                ' entity on the same connection so it can serve as the next parent and be
                ' returned.
                Dim createdFolder = New Folder(VaultService.Connection, VaultService.Connection.WebServiceManager.DocumentServiceExtensions.AddFolderWithCategory(subEntity.Entity.EntityName, currentParentFolder.Id, subEntity.Entity.ToFolder.IsLibraryFolder, subEntity.Entity.Category.ID))
                ' CopySecurityConfiguration returns the target it was given, so this reassignment
                ' keeps the same folder.
                If templateFolder.CopySecurityConfiguration Then
                    createdFolder = CopySecurityConfiguration(subEntity.Entity, createdFolder)
                End If

                createdFolders.Add(createdFolder)
                ' Recursing with the new folder as parent places grandchildren under it, and they
                ' are appended to the shared list.
                CreateSubFolders(subEntity, createdFolder, createdFolders, templateFolder)
            Next

            Return createdFolders
        End Function

        ''' <summary>
        ''' Reads the ACL of the source entity's iteration and writes its ACE entries onto the
        ''' target iteration with PrpgType.None. When the service returns no ACL array, the target's
        ''' restrictions are cleared by passing Nothing instead.
        ''' </summary>
        Public Function CopySecurityConfiguration(sourceEntity As IEntity, targetEntity As IEntity) As IEntity
            Dim securityConfig As List(Of Autodesk.Connectivity.WebServices.ACE) = New List(Of Autodesk.Connectivity.WebServices.ACE)

            'Get the source entity Access Control
            Dim sourceFolderAccessControl As Autodesk.Connectivity.WebServices.ACL() = VaultService.Connection.WebServiceManager.SecurityService.GetEntACLsByEntityIds(New Long() {sourceEntity.EntityIterationId}).ACLArray
            If Not sourceFolderAccessControl Is Nothing Then

                ' Only the first ACL is read, because exactly one entity id was requested. Its
                ' ACEs are copied one by one into the list sent to UpdateACL.
                For A = 0 To sourceFolderAccessControl(0).ACEArray.Length - 1
                    securityConfig.Add(sourceFolderAccessControl(0).ACEArray(A))
                Next

                'Update target Access Control
                VaultService.Connection.WebServiceManager.SecurityService.UpdateACL(targetEntity.EntityIterationId, securityConfig.ToArray, Autodesk.Connectivity.WebServices.PrpgType.None)
            Else
                'delete all security restrictions
                VaultService.Connection.WebServiceManager.SecurityService.UpdateACL(targetEntity.EntityIterationId, Nothing, Autodesk.Connectivity.WebServices.PrpgType.None)
            End If

            ' The target is returned as it came in, so callers can assign the result back to their
            ' own variable.
            Return targetEntity
        End Function

#End Region

#Region "AttachmentCollector"

        ''' <summary>
        ''' Containers are visited from last to first. Each active container gets one submenu per
        ''' checked class, with an id of the form ClassId.ContainerId, for example "FILE.7" for
        ''' class FILE and container id 7. Only FILE, ITEM and FLDR get a location; other class ids
        ''' leave Location unset.
        ''' </summary>
        Private Sub CreateAttachmentCollectors()
            ' The Any check skips the whole loop when the profile defines no attachment
            ' containers.
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.Attachment.AttachmentCollectorMenuContainers.Any Then
                For Each attachmentCollectorMenuContainer As AttachmentCollectorMenuContainer In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.Attachment.AttachmentCollectorMenuContainers.Reverse
                    If attachmentCollectorMenuContainer.IsActive Then
                        For Each entityClass As Zalnomex.Common.Vault.Models.EntityClass In attachmentCollectorMenuContainer.EntityClasses
                            If entityClass.ClassIdChecked Then
                                'Create context menu item
                                Dim subMenu = New CommandSite($"{entityClass.ClassId}.{attachmentCollectorMenuContainer.Id}", attachmentCollectorMenuContainer.DisplayName) With {.DeployAsPulldownMenu = attachmentCollectorMenuContainer.DeployAsPulldownMenu}

                                'Set the context menu location
                                Select Case entityClass.ClassId
                                    Case "FILE"
                                        subMenu.Location = CommandSiteLocation.FileContextMenu
                                    Case "ITEM"
                                        subMenu.Location = CommandSiteLocation.ItemContextMenu
                                    Case "FLDR"
                                        subMenu.Location = CommandSiteLocation.FolderContextMenu
                                End Select

                                'add submenu items
                                For Each menuItem In attachmentCollectorMenuContainer.AttachmentCollectors
                                    ' Entries that are not AttachmentCollectorBase are skipped, so
                                    ' they get no command.
                                    If TypeOf menuItem Is AttachmentCollectorBase Then
                                        Dim attachmentCollector As AttachmentCollectorBase = menuItem
                                        If attachmentCollector.IsActive Then
                                            ' The command id combines the class and the collector
                                            ' id. The selection type comes from the class id
                                            ' alone, and multi-select is always on for collectors.
                                            Dim commandItem = New CommandItem($"{entityClass.ClassId}.{attachmentCollector.Id}", attachmentCollector.DisplayName) With {.NavigationTypes = entityClass.ClassId.ToSelectionTypeId(Nothing).ToSingleArray, .MultiSelectEnabled = True, .Image = attachmentCollector.Icon.ToImage(16, 16)}
                                            subMenu.AddCommand(commandItem)
                                            ' The key is the new CommandItem instance, so a
                                            ' collector listed under several classes gets one
                                            ' entry per class. CollectAttachments finds it by that
                                            ' reference.
                                            Me._attachmentCollectorCommandItems.Add(commandItem, attachmentCollector)
                                        End If
                                    End If
                                Next

                                ' The site is registered only after all its commands have been
                                ' added.
                                VaultExplorer.Loader.AddSite(subMenu, VaultExplorer.Instance)
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The sender is compared by reference with the recorded CommandItems. First throws when
        ''' there is no match, and the Catch below reports that.
        ''' </summary>
        Public Sub CollectAttachments(sender As Object, e As CommandItemEventArgs)
            Try
                'Get the selected entities
                Dim entities As IEnumerable(Of IEntity) = VaultService.GetSelectedEntities(e)

                'Get the attachment collector
                Dim attachmentCollector As AttachmentCollectorBase = _attachmentCollectorCommandItems.First(Function(x) x.Key Is sender).Value

                'Collect the attachments
                VaultService.CollectAttachments(entities, attachmentCollector, True, True)
            Catch ex As Exception
                ' Any failure, including an empty lookup or a service error, is shown to the user
                ' and not passed on to the host.
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "JobQueuer"

        ''' <summary>
        ''' Follows the same pattern as the attachment menus, but CO maps to the change order menu.
        ''' Any other class id gets a custom location built from its InternalId, which is also used
        ''' to derive the selection type. Multi-select follows each queuer's own setting.
        ''' </summary>
        Private Sub CreateJobQueuers()
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.JobQueuer.JobQueuerMenuContainers.Any Then
                For Each jobQueuerMenuContainer As JobQueuerMenuContainer In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.JobQueuer.JobQueuerMenuContainers.Reverse
                    If jobQueuerMenuContainer.IsActive Then
                        For Each entityClass As Zalnomex.Common.Vault.Models.EntityClass In jobQueuerMenuContainer.EntityClasses
                            If entityClass.ClassIdChecked Then
                                'Create context menu item
                                Dim subMenu = New CommandSite($"{entityClass.ClassId}.{jobQueuerMenuContainer.Id}", jobQueuerMenuContainer.DisplayName) With {.DeployAsPulldownMenu = jobQueuerMenuContainer.DeployAsPulldownMenu}

                                'Set the context menu location
                                Select Case entityClass.ClassId
                                    Case "FILE"
                                        subMenu.Location = CommandSiteLocation.FileContextMenu
                                    Case "ITEM"
                                        subMenu.Location = CommandSiteLocation.ItemContextMenu
                                    Case "CO"
                                        subMenu.Location = CommandSiteLocation.ChangeOrderContextMenu
                                    Case "FLDR"
                                        subMenu.Location = CommandSiteLocation.FolderContextMenu
                                    Case Else
                                        ' Class ids not listed above are treated as extension
                                        ' entity types and located by InternalId.
                                        subMenu.Location = New CommandSiteLocation(entityClass.InternalId, CommandSiteLocationType.ExtensionType)
                                End Select

                                'add submenu items
                                For Each menuItem In jobQueuerMenuContainer.JobQueuers
                                    If TypeOf menuItem Is JobQueuerBase Then
                                        Dim jobQueuer As JobQueuerBase = menuItem
                                        If jobQueuer.IsActive Then
                                            ' Unlike the collector commands, multi-select here
                                            ' comes from jobQueuer.MultiSelect.
                                            Dim commandItem = New CommandItem($"{entityClass.ClassId}.{jobQueuer.Id}", jobQueuer.DisplayName) With {.NavigationTypes = entityClass.ClassId.ToSelectionTypeId(entityClass.InternalId).ToSingleArray, .MultiSelectEnabled = jobQueuer.MultiSelect, .Image = jobQueuer.Icon.ToImage(16, 16)}
                                            subMenu.AddCommand(commandItem)
                                            Me._jobQueuerCommandItems.Add(commandItem, jobQueuer)
                                        End If
                                    End If
                                Next

                                VaultExplorer.Loader.AddSite(subMenu, VaultExplorer.Instance)
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the class of the first selected entity decides the branch, so the whole selection
        ''' is handled as that class. An empty selection makes First throw, and the error is shown.
        ''' </summary>
        Public Sub QueueJobs(sender As Object, e As CommandItemEventArgs)
            Try
                Dim jobQueuer As JobQueuerBase = _jobQueuerCommandItems.First(Function(x) x.Key Is sender).Value
                Dim entities As IEnumerable(Of IEntity) = VaultService.GetSelectedEntities(e)
                Select Case entities.First.EntityClass.ServerId
                    ' For items, jobs are first queued once on all selected items. Then each
                    ' item's latest files are queued, with the item's iteration id as the fourth
                    ' argument. For example, 2 items with 3 files each lead to 1 item call and 2
                    ' file calls of 3 files each.
                    Case "ITEM"
                        'Queue file job of given item
                        VaultService.QueueJobs(entities, jobQueuer.Jobs, Nothing, -1, -1, -1, -1, VaultService.Connection.UserName)

                        'Queue file job for each file of the given item
                        For Each entity In entities
                            Dim files As IEnumerable(Of FileIteration) = VaultService.GetItemLatestFiles(entity.ToSingleArray)
                            VaultService.QueueJobs(files, jobQueuer.Jobs, Nothing, entity.EntityIterationId, -1, -1, -1, VaultService.Connection.UserName)
                        Next
                    ' Files, folders, change orders and custom entities are queued together in one
                    ' call.
                    Case Else
                        'Queue jobs of given selection
                        VaultService.QueueJobs(entities, jobQueuer.Jobs, Nothing, -1, -1, -1, -1, VaultService.Connection.UserName)
                End Select
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "QuickNew"

        ''' <summary>
        ''' Both the file and the folder button are added only when EnableQuickNewFileDialog is set.
        ''' The configured quick-new menus then follow the same container and class pattern as the
        ''' other features.
        ''' </summary>
        Private Sub CreateQuickNews()
            'Add the create new file command menu item
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableQuickNewFileDialog Then
                VaultExplorer.Loader.AddButton(_quickNewFileCommandItem, {CommandSiteLocation.FolderContextMenu}, VaultExplorer.Instance)
            End If
            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableQuickNewFileDialog Then
                VaultExplorer.Loader.AddButton(_quickNewFolderCommandItem, {CommandSiteLocation.FolderContextMenu}, VaultExplorer.Instance)
            End If

            If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.QuickNew.QuickNewMenuContainers.Any Then
                For Each quickNewMenuContainer As QuickNewMenuContainer In Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.QuickNew.QuickNewMenuContainers.Reverse
                    If quickNewMenuContainer.IsActive Then
                        For Each entityClass As Zalnomex.Common.Vault.Models.EntityClass In quickNewMenuContainer.EntityClasses
                            If entityClass.ClassIdChecked Then
                                'Create context menu item
                                Dim subMenu = New CommandSite($"{entityClass.ClassId}.{quickNewMenuContainer.Id}", quickNewMenuContainer.DisplayName) With {.DeployAsPulldownMenu = quickNewMenuContainer.DeployAsPulldownMenu}

                                'Set the context menu location
                                Select Case entityClass.ClassId
                                    Case "FILE"
                                        subMenu.Location = CommandSiteLocation.FileContextMenu
                                    Case "ITEM"
                                        subMenu.Location = CommandSiteLocation.ItemContextMenu
                                    Case "FLDR"
                                        subMenu.Location = CommandSiteLocation.FolderContextMenu
                                End Select

                                'add submenu items
                                For Each menuItem In quickNewMenuContainer.QuickNews
                                    If TypeOf menuItem Is QuickNewBase Then
                                        Dim quickNew As QuickNewBase = menuItem
                                        If quickNew.IsActive Then
                                            ' MultiSelectEnabled is not set here, so these
                                            ' commands keep the CommandItem default.
                                            Dim commandItem = New CommandItem($"{entityClass.ClassId}.{quickNew.Id}", quickNew.DisplayName) With {.NavigationTypes = entityClass.ClassId.ToSelectionTypeId(Nothing).ToSingleArray, .Image = quickNew.Icon.ToImage(16, 16)}
                                            subMenu.AddCommand(commandItem)
                                            Me._quickNewCommandItems.Add(commandItem, quickNew)

                                        End If
                                    End If
                                Next

                                VaultExplorer.Loader.AddSite(subMenu, VaultExplorer.Instance)

                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs without a Try block, so exceptions thrown here reach the caller.
        ''' </summary>
        Public Sub QuickNewFileDialog(sender As Object, e As CommandItemEventArgs)
            Dim currentFolder As IEntity = VaultService.GetSelectedEntity(e)
            ' A selected folder is kept. A non-folder selection becomes Nothing, and so does a
            ' missing selection, so the dialog starts without a preset folder.
            currentFolder = If(currentFolder Is Nothing OrElse currentFolder.EntityClass.ServerId = "FLDR", currentFolder, Nothing)

            ' False requests only the direct children of the root, and their full names are
            ' offered in the window.
            Dim folders As Autodesk.Connectivity.WebServices.Folder() = VaultService.Connection.WebServiceManager.DocumentService.GetFoldersByParentId(VaultService.Connection.FolderManager.RootFolder.Id, False)
            Dim templateFolder As Autodesk.Connectivity.WebServices.Folder = Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.QuickNewTemplatesFolder
            Dim win As QuickNewFileWindow = New QuickNewFileWindow(templateFolder, folders.Select(Function(x) x.FullName).ToArray)
            ' The first category is preselected, and First throws when the list of categories is
            ' empty.
            win.QuickNewFileCategoryCombobox.CategoryCombobox.ViewModel.SelectedCategory = win.QuickNewFileCategoryCombobox.CategoryCombobox.ViewModel.Categories.First
            win.SelectFolderControl.ViewModel.LoadPath(currentFolder, True)
            win.ShowDialog()

            ' Only an OK result creates the document. The selected folder, or Nothing, and the
            ' event args are passed on.
            If win.ViewModel.DialogResult = DialogResult.OK Then
                Me.CreateNewDocument(win, currentFolder, e)
            End If
        End Sub

#End Region


    End Class
End Namespace
