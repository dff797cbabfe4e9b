' Synchronizes Vault content into the local work folder according to the active profile's
' synchronization schemas, and builds Vault Explorer context-menu commands that create new project
' folder trees from template folders. Synchronization keeps one status per schema:
' SynchronizeWorkfolder decides per schema whether to run, acquires the files between a pre-script
' and a post-script, records any shutdown script path in the status and writes all statuses as
' JSON. RunSynchronizeWorkfolderShutdownScripts later runs those recorded paths, clears them and
' saves the statuses again. For quick projects, CreateQuickProjects registers command sites and
' fills _quickProjectCommandItems, which QuickProject uses to find the configuration behind the
' clicked item before copying the template folder and raising OnQuickProject before and after.
Imports Autodesk.Connectivity
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports Zalnomex.Common
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Extension.iTools.Services
Imports System.IO
Imports System.Windows
Imports Zalnomex.Common.Enums

Namespace Commands
    Partial Public Class VaultExplorerCommands : Inherits VaultExplorerCommandsBase

#Region " Synchronize Workfolder "

        ''' <summary>
        ''' Each recorded script is started and then removed from its status, so a path recorded
        ''' once is run once before the states file is rewritten.
        ''' </summary>
        Public Sub RunSynchronizeWorkfolderShutdownScripts()
            'Get status
            Dim synchronizationStatuses = GetWorkFolderSynchronizationStates()

            'If status adn Run ShutDownScripts
            If synchronizationStatuses.OfType(Of SynchronizationStatus).Any(Function(x) x.ShutDownScripts.Any) Then
                For Each syncStatus As SynchronizationStatus In synchronizationStatuses
                    For Each scriptFile In syncStatus.ShutDownScripts
                        ' The string overload starts the path as a process and does not wait for
                        ' it to exit, so several scripts may run at the same time.
                        RunScript(scriptFile)
                    Next
                    ' Clearing after running leaves the statuses themselves in the saved file,
                    ' with no pending scripts.
                    syncStatus.ShutDownScripts.Clear()

                Next
                'Save statuses

                Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(synchronizationStatuses, iTools.Services.ConfigurationService.iToolsWorkfolderSynchronizationStatesPath)


            End If

        End Sub
        ''' <summary>
        ''' Every schema in the active profile ends up with a status in newList, run or not, and
        ''' newList replaces the saved states. An exception from any schema leaves the loop before
        ''' the save, so nothing is written and the error dialog at the end is shown.
        ''' </summary>
        Public Sub SynchronizeWorkfolder()

            Try
                'Get status
                Dim newList As New List(Of Object)
                Dim synchronizationStatuses = GetWorkFolderSynchronizationStates()
                ' Loaded entries that are schema configurations rather than statuses are turned
                ' into statuses that carry the schema Id and its current SynchronizationId, so
                ' they count as already synchronized. Only these converted entries are kept; any
                ' real statuses mixed in are discarded.
                If synchronizationStatuses.OfType(Of SynchronizationBase).Any Then

                    Dim synchronizationStatusesFromBases As SynchronizationStatus() = synchronizationStatuses.OfType(Of SynchronizationBase).Select(Function(x) New SynchronizationStatus With {.ParentSynchronizationSchemaId = x.Id, .LastSynchronizedId = x.SynchronizationId}).ToArray
                    synchronizationStatuses = synchronizationStatusesFromBases

                End If

                ' This is the Windows account name of the running process, and it is used to track
                ' which users have synchronized when RunForAllWindowsUsers is set.
                Dim CurentUser = System.Security.Principal.WindowsIdentity.GetCurrent().Name

                'Start Workfolder Synchronization

                If iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc IsNot Nothing Then

                    'Get status if not exist create new

                    For Each syncConfig As SynchronizationBase In iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.WorkFolder.Synchronizations

                        ' Statuses are matched to schemas by schema Id. A schema with no match
                        ' gets a fresh status built from its configuration.
                        Dim syncStatus As SynchronizationStatus = DirectCast(synchronizationStatuses.FirstOrDefault(Function(x) x.ParentSynchronizationSchemaId = syncConfig.Id), SynchronizationStatus)
                        If syncStatus Is Nothing Then
                            syncStatus = New SynchronizationStatus(syncConfig) With {.ParentSynchronizationSchemaId = syncConfig.Id}
                        End If
                        ' Inactive schemas still reach newList.Add below, so their saved status is
                        ' kept unchanged.
                        If syncConfig.IsActive Then


                            ' For example, a schema with SynchronizationId 5 and a status whose
                            ' LastSynchronizedId is 4 runs. If both are 5, it runs only when
                            ' SynchronizeAlways is set, or when RunForAllWindowsUsers is set and
                            ' the current user has no entry with Id 5.
                            If syncStatus.LastSynchronizedId <> syncConfig.SynchronizationId OrElse syncConfig.SynchronizeAlways OrElse
                           (syncConfig.RunForAllWindowsUsers _
                               AndAlso syncStatus.IsSynchronizedForWindowsUsers.Any(Function(user) user.Name = CurentUser AndAlso user.LastSynchronizedId = syncConfig.SynchronizationId) = False) Then


                                ' The status is updated before any work is done. If the work
                                ' fails, the exception skips the save, so the update is not kept.
                                syncStatus.LastSynchronizedId = syncConfig.SynchronizationId
                                ' Any older entry for this user is removed before the new one is
                                ' added, so each user has one entry per status.
                                syncStatus.IsSynchronizedForWindowsUsers.RemoveAll(Function(x) x.Name = CurentUser)
                                syncStatus.IsSynchronizedForWindowsUsers.Add(New SynchronizationUser(CurentUser, syncConfig.SynchronizationId))
                                'Run PreScripts

                                Try

                                    ' The pre-script is downloaded in its latest version and
                                    ' started without waiting, so it may still be running while
                                    ' the files are acquired.
                                    RunScript(syncConfig.PreScript)

                                    Dim progressAcquireFilesSettings = New Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings.ProgressAcquireFilesSettings(VaultService.Connection, IntPtr.Zero, $"Synchronize work folder - '{syncConfig.DisplayName}'", True)
                                    ' ForceOverwriteAll replaces local copies in the work folder,
                                    ' including copies the user changed locally.
                                    progressAcquireFilesSettings.OptionsResolution.OverwriteOption = Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
                                    progressAcquireFilesSettings.DefaultAcquisitionOption = Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquisitionOption.Download
                                    ' The related files gathered are children (recursively),
                                    ' library contents and attachments, each in its latest version
                                    ' rather than the released one.
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeAttachments = True
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
                                    progressAcquireFilesSettings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Latest

                                    ' The shutdown script is acquired together with the other
                                    ' files, and only its work-folder path is stored;
                                    ' RunSynchronizeWorkfolderShutdownScripts runs it later.
                                    If syncConfig.ShutdownScript IsNot Nothing Then
                                        Dim shutdownScriptFile = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(syncConfig.ShutdownScript.MasterId)
                                        progressAcquireFilesSettings.AddEntityToAcquire(shutdownScriptFile.ToFileIteration)
                                        syncStatus.ShutDownScripts.Add(shutdownScriptFile.ToFileIteration.ToWorkFolderFullName)
                                    End If
                                    ' Select Case True takes the first type test that matches.
                                    ' Other schema types acquire only the shutdown script, if one
                                    ' is set.
                                    Select Case True

                                        Case TypeOf syncConfig Is SynchronizationFolder
                                            Dim syncFolder = DirectCast(syncConfig, SynchronizationFolder).Folder
                                            progressAcquireFilesSettings.AddEntityToAcquire(syncFolder.ToFolder)
                                            ' Replicating the folder tree creates the local
                                            ' folders too, including Vault folders that hold no
                                            ' files.
                                            VaultService.ReplicateFoldersToWorkFolder(syncFolder.ToFolder)

                                        Case TypeOf syncConfig Is SynchronizationFile
                                            Dim syncFile = DirectCast(syncConfig, SynchronizationFile)
                                            ' The stored file is resolved by master Id to its
                                            ' newest version, so an older iteration stored in the
                                            ' configuration still downloads the latest file.
                                            Dim latestSyncFile = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(syncFile.File.MasterId)
                                            progressAcquireFilesSettings.AddEntityToAcquire(latestSyncFile.ToFileIteration)

                                    End Select

                                    ' This call blocks while the progress dialog acquires
                                    ' everything added above.
                                    Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.AcquireFiles(progressAcquireFilesSettings)

                                    'Run PostScripts
                                    RunScript(syncConfig.PostScript)
                                    ' The message box is modal, so the next schema waits until the
                                    ' user closes it.
                                    If Not String.IsNullOrEmpty(syncConfig.MessageForUser) Then
                                        MessageBox.Show(syncConfig.MessageForUser, "Message", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                    End If
                                Catch ex As Exception
                                    ' The error is wrapped with the schema's display name and
                                    ' reaches the outer Catch, which shows it; no statuses are
                                    ' saved in that case.
                                    Throw New Exception($"Synchronize work folder failed {syncConfig.DisplayName}, {ex.Message.ToErrorDescription}")
                                End Try

                            End If
                        End If
                        ' Statuses for schemas no longer in the profile never reach newList, so
                        ' they drop out of the saved file. With no active profile, an empty list
                        ' is saved.
                        newList.Add(syncStatus)
                    Next
                End If

                'Save statuses
                Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(newList, iTools.Services.ConfigurationService.iToolsWorkfolderSynchronizationStatesPath)


            Catch ex As Exception
                ' Both wrapped schema failures and loading errors end up here, shown as a dialog
                ' instead of being thrown to the caller.
                Autodesk.DataManagement.Client.Framework.Forms.Library.ShowError(ex.Message.ToErrorDescription, $"Error in {NameOf(SynchronizeWorkfolder)}")
            End Try
        End Sub

        ''' <summary>
        ''' The script is resolved by master Id to its latest version, downloaded, and started from
        ''' its local path.
        ''' </summary>
        Public Sub RunScript(ByVal scriptFile As Autodesk.Connectivity.WebServices.File)

            If scriptFile IsNot Nothing Then
                Dim latestScriptFile = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(scriptFile.MasterId)

                ' A returned Id of -1 is treated as no file, and nothing runs.
                If latestScriptFile.Id <> -1 Then

                    Dim acquireFilesResults = VaultService.AcquireFileProgress(latestScriptFile.ToFileIteration, IntPtr.Zero, "Download")
                    ' Only the first acquired file's local path is started.
                    RunScript(acquireFilesResults.FileResults.First.LocalPath.FullPath)
                End If
            End If

        End Sub
        ''' <summary>
        ''' The file name is passed straight to Process, and the Using block disposes only the
        ''' Process object; the started program keeps running and is not waited for.
        ''' </summary>
        Public Sub RunScript(ByVal scriptFile As String)

            Using proc As New Process
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                proc.StartInfo.FileName = scriptFile
                proc.Start()
            End Using

        End Sub

#End Region


#Region " Quick Project "


        ''' <summary>
        ''' One command site is made for each active container and each checked entity class, with
        ''' one item for each active quick project. The site Id combines class Id and container Id,
        ''' so the same container shown for several classes gets distinct sites.
        ''' </summary>
        Private Sub CreateQuickProjects()


            For Each menuContainer In iTools.Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.QuickProject.QuickProjectMenuContainers.Reverse
                If menuContainer.IsActive Then
                    For Each mentClass In DirectCast(menuContainer, MenuContainer).EntityClasses

                        If mentClass.ClassIdChecked Then

                            '1.1.1.2.1 Commands
                            Dim commandCategory As New CommandSite($"{mentClass.ClassId}.{menuContainer.Id}", menuContainer.DisplayName)
                            ' A class Id other than these three leaves Location at its default
                            ' value.
                            Select Case mentClass.ClassId
                                Case "FILE"
                                    commandCategory.Location = CommandSiteLocation.FileContextMenu
                                Case "ITEM"
                                    commandCategory.Location = CommandSiteLocation.ItemContextMenu
                                Case "FLDR"
                                    commandCategory.Location = CommandSiteLocation.FolderContextMenu
                            End Select

                            For Each quickProjectEntry As Object In menuContainer.QuickProjects
                                ' The entry is typed Object, so IsActive, Id, DisplayName and Icon
                                ' are reached late-bound. The icon bytes are turned into a 16×16
                                ' image.
                                If TypeOf quickProjectEntry Is QuickProjectBase AndAlso quickProjectEntry.IsActive Then
                                    Dim quickProjectItem As New CommandItem(quickProjectEntry.Id, quickProjectEntry.DisplayName) With {
                                    .Image = DirectCast(quickProjectEntry.Icon, Byte()).ToImage(16, 16)}

                                    commandCategory.AddCommand(quickProjectItem)
                                    ' This map from menu item to configuration entry is how
                                    ' QuickProject finds which entry was clicked.
                                    _quickProjectCommandItems.Add(quickProjectItem, quickProjectEntry)

                                End If
                            Next
                            VaultExplorer.Loader.AddSite(commandCategory, Entries.VaultExplorer.Instance)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' First throws if the sender was never registered in CreateQuickProjects. Only
        ''' QuickProjectFolder entries do any work.
        ''' </summary>
        Public Sub QuickProject(sender As Object, e As CommandItemEventArgs)
            Dim selectedQuickProjectBase = _quickProjectCommandItems.First(Function(x) x.Key Is sender).Value
            If TypeOf selectedQuickProjectBase Is QuickProjectFolder Then
                Dim selectedQuickProject = DirectCast(selectedQuickProjectBase, QuickProjectFolder)
                ' The preset root name and Id are captured here so the Finally block can restore
                ' them after a run has changed them.
                Dim presetRootFolder = selectedQuickProject.RootFolder
                Dim presetRootName = If(presetRootFolder Is Nothing, Nothing, presetRootFolder.Name)
                Dim presetRootId = If(presetRootFolder Is Nothing, Nothing, presetRootFolder.Id)
                Try

                    Dim selectedFolder = VaultService.GetSelectedEntity(e)

                    ' The template is looked up by its full path. An Id of -1 means the template
                    ' folder no longer exists, and the command stops.
                    Dim root = VaultService.Connection.WebServiceManager.DocumentService.FindFoldersByPaths(selectedQuickProject.TemplateFolder.FullName.ToSingleArray).FirstOrDefault
                    If root.Id = -1 Then
                        MessageBox.Show($"Template removed for project {selectedQuickProject.TemplateFolder.FullName}, commmand aborted")
                        Exit Sub
                    End If

                    Dim sourceFolder As Zalnomex.Common.Vault.Models.Entity
                    Dim targetFolder As Folder

                    'Run autoBeforeQuickProject

                    RaiseEvent OnQuickProject(selectedQuickProject, BeforeOrAfter.Before)


                    ' A Before handler can cancel creation by setting BreakCreation. The flag is
                    ' reset so the next run is not blocked.
                    If selectedQuickProject.BreakCreation Then
                        selectedQuickProject.BreakCreation = False
                        Exit Sub
                    End If


                    If String.IsNullOrWhiteSpace(selectedQuickProject.RootFolder.Name) Then
                        ' When Item1 is true, the dialog result is treated as a cancel. Otherwise
                        ' the entered text becomes the root name.
                        Dim existingFolder = DialogService.GetStringFromUser("Enter name for new project folder root", Nothing)
                        If existingFolder.Item1 Then
                            Exit Sub
                        Else
                            selectedQuickProject.RootFolder.Name = existingFolder.Item2
                        End If

                    End If
                    ' A blank entry from the dialog also ends the command.
                    If String.IsNullOrWhiteSpace(selectedQuickProject.RootFolder.Name) Then
                        Exit Sub

                    End If
                    ' The new root name is compared by exact string equality with direct children
                    ' of the selected folder only.
                    If VaultService.Connection.FolderManager.GetChildFolders(selectedFolder.ToFolder, False, False).Any(Function(f) f.Name = selectedQuickProject.RootFolder.Name) Then
                        MessageBox.Show($"Folder exist: {selectedQuickProject.RootFolder.Name}, commmand aborted")
                        Exit Sub
                    End If


                    sourceFolder = New Zalnomex.Common.Vault.Models.Entity(root.ToFolder)
                    ' The new root is created under the selected folder with the template's
                    ' library flag and category. Its Id is stored in the configuration so After
                    ' handlers can see it.
                    targetFolder = New Folder(VaultService.Connection, VaultService.Connection.WebServiceManager.DocumentServiceExtensions.AddFolderWithCategory(selectedQuickProject.RootFolder.Name, selectedFolder.EntityIterationId, sourceFolder.Entity.ToFolder.IsLibraryFolder, sourceFolder.Entity.Category.ID))
                    selectedQuickProject.RootFolder.Id = targetFolder.Id
                    If selectedQuickProject.CopySecurityConfiguration Then
                        targetFolder = CType(CopySecurityConfiguration(sourceFolder.Entity, targetFolder), Folder)

                    End If
                    ' The root is added first, so DestinationFolders.First is always the new root
                    ' in the steps below.
                    Dim DestinationFolders As List(Of Folder) = New List(Of Folder)()
                    DestinationFolders.Add(targetFolder)

                    '1.1.3 Copy sub folders configuration files

                    CreateSubFolders(sourceFolder, targetFolder, DestinationFolders, selectedQuickProject)

                    ' The configured root properties are applied to the new root after the
                    ' subfolders have been created.
                    VaultService.SetPropertyValue(DestinationFolders.First, selectedQuickProject.RootFolder.Properties)

                    If selectedQuickProject.EditPropertiesOnRootFolder Then
                        DataCardService.CreateDataCardWindow(DestinationFolders.First, Nothing).ShowDialog()
                    End If

                    RaiseEvent OnQuickProject(selectedQuickProject, BeforeOrAfter.After)

                    VaultService.ReplicateFoldersToWorkFolder(DestinationFolders.First)
                    ' If the new root's iteration Id matches the selected folder's, the view is
                    ' refreshed; otherwise Vault Explorer navigates to the new root.
                    If DestinationFolders.First.EntityIterationId = selectedFolder.EntityIterationId Then
                        e.Context.ForceRefresh = True
                    Else
                        e.Context.GoToLocation = VaultService.GotToLocation(DestinationFolders.First)
                    End If

                Catch ex As Exception
                    ' Failures are shown to the user. The Finally block still restores the
                    ' configuration.
                    ShowError(ex)
                Finally
                    ' This runs on every exit, including the early Exit Sub paths, so a name or Id
                    ' entered for one run never carries into the next use of this shared config,
                    ' while the configured root folder name and properties are kept.
                    If presetRootFolder IsNot Nothing Then
                        presetRootFolder.Name = presetRootName
                        presetRootFolder.Id = presetRootId
                    End If
                    ' Without a preset root, a new empty root is assigned, so the next run asks
                    ' for a name again.
                    selectedQuickProject.RootFolder = If(presetRootFolder, New QuickProjectRootFolder)
                End Try

            End If

        End Sub

#End Region

    End Class
End Namespace
