' Backs a work-folder manager control that lists local files under a root work folder and lets the
' user open, locate, delete or purge them. Each search command clears Files, runs a Vault query on
' a BackgroundWorker, and then fills Files on completion, filtering by check-out state or user
' where needed. Deletion and purging run off the UI thread and report progress through Status.
' RootFolder must be set before any search, because its setter derives RootWorkFolderPath, which
' every query uses. CommandEventArgs must be assigned before GoToEntity runs, because that command
' writes the target location into its Context and then closes the host window.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    Public Class WorkfolderManagerControlViewModel
        Implements INotifyPropertyChanged

#Region "Properties"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Holds the rows shown in the list. Each search clears and refills it, and deletion
        ''' removes only the entries whose files were actually deleted.
        ''' </summary>
        Property Files As ObservableCollection(Of WorkfolderEntity) = New ObservableCollection(Of WorkfolderEntity)
        ''' <summary>
        ''' Defaults to the shared VaultService instance, so work folder, connection and queries all
        ''' come from the same service.
        ''' </summary>
        Friend Property VaultService As VaultService = VaultService.Instance
        Property Status As String

        ''' <summary>
        ''' Shared event raised by StopCommand. Because it is Shared, a handler attached through the
        ''' type hears the event from any instance of this view model.
        ''' </summary>
        Public Shared Event OnStop()
        ''' <summary>
        ''' GoToEntity dereferences Context on this value, so the host has to assign it before that
        ''' command can be used.
        ''' </summary>
        Property CommandEventArgs As CommandItemEventArgs

        Private Property _rootFolder As Folder

        Property RootFolder As Folder
            Set(value As Folder)
                ' Setting the same folder again returns early and skips recomputing
                ' RootWorkFolderPath. A Nothing value is not accepted, because FullName is read
                ' right after the assignment.
                If Equals(RootFolder, value) Then Return
                _rootFolder = value

                ' A Vault path starting with "$" is rebased onto the local work folder, and the
                ' slashes are then normalised. For example, with WorkFolder "C:\Work\" and
                ' FullName "$/Designs/A", concatenation gives "C:\Work\/Designs/A", the first
                ' Replace gives "C:\Work\\Designs\A", and the second gives "C:\Work\Designs\A".
                ' Paths without "$" only have their slashes normalised.
                RootWorkFolderPath = If(RootFolder.FullName.StartsWith("$"), VaultService.WorkFolder & RootFolder.FullName.Substring(1), RootFolder.FullName).Replace("/", "\").Replace("\\", "\")
            End Set
            Get
                Return _rootFolder
            End Get
        End Property

        Property RootWorkFolderPath As String
        ReadOnly Property RootVaultFolderPath As String

        ''' <summary>
        ''' The non-vaulted search sets this to False and the vaulted searches set it to True.
        ''' </summary>
        Property GoToFolderVisible As Boolean = False
        Property SelectAllVisible As Boolean = True

        ''' <summary>
        ''' The commands use this only as a "something is selected" guard. The file they act on is
        ''' read from the list view's own selection.
        ''' </summary>
        Property SelectedWorkfolderEntity As WorkfolderEntity

        Property WorkfolderManagerControl As WorkfolderManagerControl

        Private Property _mainWindow As Window

        ReadOnly Property MainWindow As Window
            Get
                ' The host window is resolved lazily on first access and then cached. If the
                ' control is not yet inside a window, GetWindow returns Nothing and the lookup is
                ' tried again on the next access.
                If _mainWindow Is Nothing Then _mainWindow = Window.GetWindow(WorkfolderManagerControl)
                Return _mainWindow
            End Get
        End Property

        ''' <summary>
        ''' The commands reach straight into the control's FilesListView, so this reference is
        ''' required for every command that works on the selection.
        ''' </summary>
        Public Sub New(workfolderManagerControl As WorkfolderManagerControl)
            Me.WorkfolderManagerControl = workfolderManagerControl
        End Sub

#End Region


#Region "Error handling"

        ''' <summary>
        ''' Common error sink: shows a modal message box and also keeps the message in Status.
        ''' </summary>
        Public Sub ShowError(ex As Exception)
            MessageBox.Show($"Error: {ex.Message}", "Error", MessageBoxButton.OK, MessageBoxImage.[Error])
            Status = $"Error: {ex.Message}"
        End Sub
#End Region


#Region "Commands"

#Region "Clear list"

        Private _clearListCommand As RelayCommand

        ReadOnly Property ClearListCommand As RelayCommand
            Get
                ' If returns the cached command when the field is set. Otherwise
                ' ProcessService.AssignCommand receives the field and a new RelayCommand. Every
                ' command property below follows this same pattern.
                Return If(_clearListCommand, ProcessService.AssignCommand(_clearListCommand, New RelayCommand(AddressOf ClearList)))
            End Get
        End Property

        Private Sub ClearList()
            ' Only empties the displayed list. Nothing on disk is touched.
            Files.Clear()
        End Sub

#End Region

#Region "Select all"

        Private _selectAllCommand As RelayCommand

        ReadOnly Property SelectAllCommand As RelayCommand
            Get
                Return If(_selectAllCommand, ProcessService.AssignCommand(_selectAllCommand, New RelayCommand(AddressOf SelectAll)))
            End Get
        End Property

        Private Sub SelectAll()
            ' Selects the rows in the view rather than in the model. DeleteSelectedFiles reads the
            ' view's SelectedItems, so Select All feeds straight into a bulk delete.
            WorkfolderManagerControl.FilesListView.SelectAll()
        End Sub

#End Region

#Region "Go to workfolder command"

        Private _goToWorkfolderCommand As RelayCommand

        ReadOnly Property GoToWorkfolderCommand As RelayCommand
            Get
                Return If(_goToWorkfolderCommand, ProcessService.AssignCommand(_goToWorkfolderCommand, New RelayCommand(AddressOf GoToWorkfolder)))
            End Get
        End Property

        Private Sub GoToWorkfolder()
            ' Opens the folder that contains the selected file in the shell. FullName is read
            ' late-bound from the list view's SelectedItem.
            If SelectedWorkfolderEntity IsNot Nothing Then _
                Process.Start(Path.GetDirectoryName(WorkfolderManagerControl.FilesListView.SelectedItem.FullName))
        End Sub

#End Region

#Region "Stop command"

        Private _stopCommand As RelayCommand

        ReadOnly Property StopCommand As RelayCommand
            Get
                Return If(_stopCommand, ProcessService.AssignCommand(_stopCommand, New RelayCommand(AddressOf StopCode)))
            End Get
        End Property

        Private Sub StopCode()
            ' Only raises the shared event. Nothing in this class cancels the search or delete
            ' workers itself.
            RaiseEvent OnStop()
        End Sub

#End Region

#Region "Goto entity command"

        Private _goToEntityCommand As RelayCommand

        ReadOnly Property GoToEntityCommand As RelayCommand
            Get
                Return If(_goToEntityCommand, ProcessService.AssignCommand(_goToEntityCommand, New RelayCommand(AddressOf GoToEntity)))
            End Get
        End Property


        Private Sub GoToEntity()
            If SelectedWorkfolderEntity IsNot Nothing Then
                ' Hands the selected entity's Vault location to the explorer command context, then
                ' closes the host window.
                CommandEventArgs.Context.GoToLocation = VaultService.GotToLocation(SelectedWorkfolderEntity.Entity)
                MainWindow.Close()
            End If
        End Sub

#End Region

#Region "OpenFileCommand"

        Private _openFileCommand As RelayCommand

        ReadOnly Property OpenFileCommand As RelayCommand
            Get
                Return If(_openFileCommand, ProcessService.AssignCommand(_openFileCommand, New RelayCommand(AddressOf OpenFile)))
            End Get
        End Property

        Private Sub OpenFile()
            ' Opens the selected file with the application associated with its type.
            If SelectedWorkfolderEntity IsNot Nothing Then _
                Process.Start(WorkfolderManagerControl.FilesListView.SelectedItem?.FullName)
        End Sub

#End Region

#Region "DeleteSelectedFilesCommand"

        Private _deleteSelectedFilesCommand As RelayCommand

        ReadOnly Property DeleteSelectedFilesCommand As RelayCommand
            Get
                Return If(_deleteSelectedFilesCommand, ProcessService.AssignCommand(_deleteSelectedFilesCommand, New RelayCommand(AddressOf DeleteSelectedFiles)))
            End Get
        End Property

        Private Sub DeleteSelectedFiles()
            Try
                ' Nothing is deleted when the list has no selection.
                If SelectedWorkfolderEntity Is Nothing Then Return

                ' The selection is copied to an array on the UI thread before the worker starts,
                ' because the ListView must not be accessed from the worker thread.
                Dim workfolderEntities =
                        WorkfolderManagerControl.FilesListView.SelectedItems.Cast _
                            (Of Object)().Select(Function(item) DirectCast(item, WorkfolderEntity)).ToArray()

                ' WorkerReportsProgress must be True, otherwise ReportProgress throws
                ' InvalidOperationException.
                Dim backgroundWorker = New BackgroundWorker With {.WorkerReportsProgress = True}
                AddHandler backgroundWorker.DoWork,
                    Sub(sender, e)
                        ' Collects only the files that were deleted, so any file that failed to
                        ' delete stays in the list.
                        Dim result As New List(Of WorkfolderEntity)

                        For Each entity As WorkfolderEntity In workfolderEntities
                            Try
                                ' Sends the file to the Recycle Bin rather than deleting it
                                ' permanently. The shell shows only its error dialogs, with no
                                ' confirmation or progress UI.
                                FileIO.FileSystem.DeleteFile(entity.FullName, FileIO.UIOption.OnlyErrorDialogs,
                                                             FileIO.RecycleOption.SendToRecycleBin)
                                ' The percentage is a fixed 10. Only the UserState message is
                                ' used, and it becomes Status.
                                backgroundWorker.ReportProgress(10, $"Delete: {entity.FullName}")
                                result.Add(entity)
                            Catch ex As Exception
                                ' On failure the user chooses what happens next. No stops the loop
                                ' and returns the files deleted so far, while Yes moves on to the
                                ' next file.
                                If MessageBox.Show(
                                    $"Error delete file: {entity.FullName}, {ex.Message} - proceed with next?",
                                    "Error delete file", MessageBoxButton.YesNo, MessageBoxImage.Error) =
                                   MessageBoxResult.No Then
                                    e.Result = result
                                    Exit Sub
                                End If
                            End Try
                        Next
                        e.Result = result
                    End Sub

                ' ProgressChanged is raised on the thread that started the worker, so Status is
                ' set there for each deleted file.
                AddHandler backgroundWorker.ProgressChanged, Sub(sender, e) Status = $"{e.UserState}"

                AddHandler backgroundWorker.RunWorkerCompleted,
                    Sub(sender, e)
                        ' Runs on the starting thread and removes exactly the entities collected
                        ' in result. For example, if three files are selected and the second fails
                        ' with Yes chosen, two rows are removed.
                        DirectCast(e.Result, List(Of WorkfolderEntity)).ForEach(Sub(x) Files.Remove(x))
                        Status = $"Files in list {Files.Count}"
                    End Sub

                backgroundWorker.RunWorkerAsync()
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "FindNonVaultedFilesCommand"

        Private _findNonVaultedFilesCommand As RelayCommand

        ''' <summary>
        ''' Holds the most recently started search. Each completion handler compares its sender to
        ''' this field, so an older search that finishes late cannot overwrite the results of a
        ''' newer one.
        ''' </summary>
        Private _searchWorker As BackgroundWorker

        ReadOnly Property FindNonVaultedFilesCommand As RelayCommand
            Get
                Return If(_findNonVaultedFilesCommand, ProcessService.AssignCommand(_findNonVaultedFilesCommand, New RelayCommand(AddressOf FindNonVaultedFiles)))
            End Get
        End Property

        Private Sub FindNonVaultedFiles()
            Try
                ' The list is emptied before the search starts, so the old results disappear while
                ' the search runs.
                Files.Clear()

                GoToFolderVisible = False

                Status = "Find non vaulted files, please wait.."

                Dim backgroundWorker = New BackgroundWorker()
                _searchWorker = backgroundWorker

                AddHandler backgroundWorker.DoWork,
                    Sub(sender, e)
                        ' Maps the local root path to its Vault folder, whose FullName is passed
                        ' to the query along with the local path.
                        Dim folder = VaultService.GetVaultFolderByWorkFolderName(RootWorkFolderPath)
                        ' OrderBy is deferred, so the sort actually runs when the completion
                        ' handler calls ToList.
                        e.Result =
                            VaultService _
                                .GetFilesNotInVault(RootWorkFolderPath, {}, IncludeOrExclude.Include, folder.FullName) _
                                .OrderBy(Function(x) x.FullName)
                    End Sub

                AddHandler backgroundWorker.RunWorkerCompleted,
                    Sub(sender, e)
                        ' Discards results from a search that a later search has replaced. For
                        ' example, if the non-vaulted search finishes after a vaulted search was
                        ' started, its results are ignored.
                        If sender IsNot _searchWorker Then Return
                        ' An exception thrown in DoWork arrives here as e.Error. Reading e.Result
                        ' in that case would rethrow it, so the handler returns early.
                        If e.Error IsNot Nothing Then
                            ShowError(e.Error)
                            Return
                        End If
                        DirectCast(e.Result, IEnumerable(Of WorkfolderEntity)).ToList _
                            .ForEach(Sub(x) Files.Add(x))
                        Status = $"Non vaulted files: {Files.Count}"
                    End Sub
                backgroundWorker.RunWorkerAsync()

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "FindVaultedAndCheckedInFilesCommand"

        Private _findVaultedAndCheckedInFilesCommand As RelayCommand

        ReadOnly Property FindVaultedAndCheckedInFilesCommand As RelayCommand
            Get
                Return If(_findVaultedAndCheckedInFilesCommand, ProcessService.AssignCommand(_findVaultedAndCheckedInFilesCommand, New RelayCommand(AddressOf FindVaultedAndCheckedInFiles)))
            End Get
        End Property

        ''' <summary>
        ''' Queries all vaulted files and then keeps only those that are not checked out, in the
        ''' completion handler.
        ''' </summary>
        Private Sub FindVaultedAndCheckedInFiles()
            Try
                Files.Clear()
                GoToFolderVisible = True
                Status = "Find vaulted and checked in files, please wait.."

                Dim backgroundWorker = New BackgroundWorker()
                _searchWorker = backgroundWorker

                AddHandler backgroundWorker.DoWork,
                Sub(sender, e)
                    Dim folder = VaultService.GetVaultFolderByWorkFolderName(RootWorkFolderPath)
                    e.Result =
                        VaultService _
                            .GetFilesInVault(RootWorkFolderPath, {}, IncludeOrExclude.Include, folder.FullName) _
                            .OrderBy(Function(x) x.FullName)
                End Sub

                AddHandler backgroundWorker.RunWorkerCompleted,
                    Sub(sender, e)
                        If sender IsNot _searchWorker Then Return
                        If e.Error IsNot Nothing Then
                            ShowError(e.Error)
                            Return
                        End If
                        DirectCast(e.Result, IEnumerable(Of WorkfolderEntity)).ToList _
                            .ForEach(Sub(x)
                                         ' Each Entity must be a FileIteration. An entity of any
                                         ' other type makes the cast throw InvalidCastException.
                                         If Not DirectCast(x.Entity, FileIteration).IsCheckedOut Then _
                                            Files.Add(x)
                                     End Sub)
                        Status = $"Vaulted and checked in files: {Files.Count}"
                    End Sub
                backgroundWorker.RunWorkerAsync()

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "FindCheckedOutByMeFilesCommand"

        Private _findCheckedOutByMeFilesCommand As RelayCommand

        ReadOnly Property FindCheckedOutByMeFilesCommand As RelayCommand
            Get
                Return If(_findCheckedOutByMeFilesCommand, ProcessService.AssignCommand(_findCheckedOutByMeFilesCommand,
                                                      New RelayCommand(AddressOf FindCheckedOutByMeFiles)))
            End Get
        End Property

        ''' <summary>
        ''' Runs the same query as the checked-in search. The two differ only in the filter applied
        ''' on completion.
        ''' </summary>
        Private Sub FindCheckedOutByMeFiles()
            Try
                Files.Clear()
                GoToFolderVisible = True
                Status = $"Find files checked out by {VaultService.Connection.UserName}, please wait.."

                Dim backgroundWorker = New BackgroundWorker()
                _searchWorker = backgroundWorker


                AddHandler backgroundWorker.DoWork,
                Sub(sender, e)
                    Dim folder = VaultService.GetVaultFolderByWorkFolderName(RootWorkFolderPath)
                    e.Result =
                        VaultService _
                            .GetFilesInVault(RootWorkFolderPath, {}, IncludeOrExclude.Include, folder.FullName) _
                            .OrderBy(Function(x) x.FullName)
                End Sub

                AddHandler backgroundWorker.RunWorkerCompleted,
                    Sub(sender, e)
                        If sender IsNot _searchWorker Then Return
                        If e.Error IsNot Nothing Then
                            ShowError(e.Error)
                            Return
                        End If
                        DirectCast(e.Result, IEnumerable(Of WorkfolderEntity)).ToList _
                            .ForEach(Sub(x)
                                         ' Keeps the files whose checked-out user ID matches the
                                         ' current connection's user.
                                         If DirectCast(x.Entity, FileIteration).CheckedOutUserId = VaultService.Connection.UserID Then _
                                            Files.Add(x)
                                     End Sub)
                        Status = $"Files checked out by {VaultService.Connection.UserName}: {Files.Count}"
                    End Sub
                backgroundWorker.RunWorkerAsync()

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

#End Region

#Region "purge work folder"

        Private _purgeWorkfolderCommand As RelayCommand

        ReadOnly Property PurgeWorkfolderCommand As RelayCommand
            Get
                Return If(_purgeWorkfolderCommand, ProcessService.AssignCommand(_purgeWorkfolderCommand, New RelayCommand(AddressOf PurgeWorkfolder)))
            End Get
        End Property

        Private Sub PurgeWorkfolder()
            Try
                ' Removing the handler before adding it leaves a single subscription, even when a
                ' purge is started more than once. Removing a handler that is not subscribed does
                ' nothing.
                RemoveHandler FileService.OnPurgeWorkFolder, AddressOf PurgeStatusChanged
                AddHandler FileService.OnPurgeWorkFolder, AddressOf PurgeStatusChanged

                ' Runs on the thread pool and purges each top-level subdirectory of the work
                ' folder in turn. Files sitting directly in the work folder are not passed to
                ' PurgeWorkfolder.
                Task.Factory.StartNew(Sub()
                                          Try
                                              Dim folders = Directory.GetDirectories(VaultService.WorkFolder).ToList()
                                              folders.ForEach(Sub(folder)
                                                                  FileService.PurgeWorkfolder(folder, False)
                                                              End Sub)
                                              Status = "Purge done..."
                                          Catch ex As Exception
                                              ShowError(ex)
                                          Finally
                                              ' The handler is unsubscribed whether the purge
                                              ' succeeded or failed.
                                              RemoveHandler FileService.OnPurgeWorkFolder, AddressOf PurgeStatusChanged
                                          End Try
                                      End Sub)
            Catch ex As Exception
                ' Catches only errors raised while starting the task. Errors inside the task are
                ' handled by its own Catch.
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Forwards each progress message from FileService into Status.
        ''' </summary>
        Private Sub PurgeStatusChanged(x As String)
            Status = x
        End Sub

#End Region

#End Region


    End Class
End Namespace
