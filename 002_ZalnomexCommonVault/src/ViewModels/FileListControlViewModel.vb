' View model for a file-list control. It holds the file entries, the current selection, a log of
' process messages and a batch status string. Initialize must run first: it hooks
' Files.CollectionChanged so Status follows the entry count, and it sets context-menu visibility.
' Outside code reports batch progress through OnProcessFile and Log, and reads StopBatch, which
' StopBatchCommand raises. Each command is created on first access and cached in its backing
' field. The list commands act on SelectedFile and SelectedItems, which nothing in this class
' assigns.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Enums.ProcessState
Imports PropertyChanged

Namespace ViewModels

    ''' <summary>
    ''' The PropertyChanged weaver attribute makes each auto property raise PropertyChanged when
    ''' set, so bindings see changes to Status, SelectedIndex and the others.
    ''' </summary>
    <AddINotifyPropertyChangedInterface()>
    Public Class FileListControlViewModel

        ''' <summary>
        ''' Keep this instance after Initialize, because the CollectionChanged handler is attached
        ''' to it; assigning a new collection would leave Status no longer updated.
        ''' </summary>
        Public Property Files As ObservableCollection(Of WorkfolderEntity) = New ObservableCollection(Of WorkfolderEntity)

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public Property SelectedFile As WorkfolderEntity

        ''' <summary>
        ''' A plain List raises no change notifications of its own, so the removal commands below
        ''' take a snapshot of it before touching Files.
        ''' </summary>
        Public Property SelectedItems As List(Of WorkfolderEntity) = New List(Of WorkfolderEntity)

        ''' <summary>
        ''' OnProcessFile sets this to the index of the file being started.
        ''' </summary>
        Public Property SelectedIndex As Int32

        Public Property ContextMenuVisible As Boolean

        'Log properties
        Public Property LogItems As ObservableCollection(Of MonitoredProcessLogItem) = New ObservableCollection(Of MonitoredProcessLogItem)

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public Property SelectedLogItem As MonitoredProcessLogItem

        'Batch property
        Public Property Status As String = String.Empty

        ''' <summary>
        ''' StopBatchSub sets this to True, and no code in this class sets it back to False.
        ''' </summary>
        Public Property StopBatch As Boolean

        'Reference to parent
        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public Property StartBatchCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public Property RemoveAutocadDwgsFromListCommand As RelayCommand

#Region "ContextMenu init"

        ''' <summary>
        ''' Call this once: each call adds another CollectionChanged handler.
        ''' </summary>
        Public Sub Initialize(adminMode As Boolean)

            AddHandler Files.CollectionChanged, AddressOf FilesCollectionChanged
            ContextMenuVisible = adminMode

        End Sub

        Private Sub FilesCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

            ' The count is converted implicitly to text, for example 3 entries gives "3". This
            ' replaces any "index/count" progress text whenever the list changes.
            Status = Files.Count

        End Sub

#End Region

#Region "Log"

        ''' <summary>
        ''' Each entry records the current process id together with the state and message.
        ''' </summary>
        Public Sub Log(message As String, processState As ProcessState)

            ProcessService.DoEvents()
            LogItems.Add(New MonitoredProcessLogItem(processState, Process.GetCurrentProcess.Id, message))
            ProcessService.DoEvents()

        End Sub

        ''' <summary>
        ''' A non-blank message is only logged. A blank message means a BEFORE or AFTER notice for
        ''' Files(index), which must be a valid zero-based index. For example, index 2 of 5 files
        ''' before processing gives Status "2/5", a "Start process" log line and SelectedIndex 2.
        ''' The first file therefore shows "0/5".
        ''' </summary>
        Public Sub OnProcessFile(index As Int32, beforeOrAfter As BeforeOrAfter, message As String, processState As ProcessState)

            ProcessService.DoEvents()

            If Not String.IsNullOrWhiteSpace(message) Then

                Log(message, processState)

            Else

                If beforeOrAfter = BeforeOrAfter.BEFORE Then

                    Status = $"{index}/{Files.Count}"

                    Log($"Start process: {Files(index).FullName}", processState)

                    SelectedIndex = index

                Else

                    Log($"Finished process: {Files(index).FullName}", processState)

                End If

            End If

            ProcessService.DoEvents()

        End Sub

        'ClearLogCommand
        Private _clearLogCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property ClearLogCommand As RelayCommand
            Get
                ' Returns the cached command if there is one, otherwise the one produced by
                ' ProcessService.AssignCommand. Every command property below uses the same
                ' pattern.
                Return If(_clearLogCommand, ProcessService.AssignCommand(_clearLogCommand, New RelayCommand(AddressOf ClearLog)))
            End Get
        End Property

        Private Sub ClearLog()

            LogItems.Clear()

        End Sub

#End Region

#Region "Batch"

        'StopBatchCommand
        Private _stopBatchCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property StopBatchCommand As RelayCommand
            Get
                Return If(_stopBatchCommand, ProcessService.AssignCommand(_stopBatchCommand, New RelayCommand(AddressOf StopBatchSub)))
            End Get
        End Property

        Private Sub StopBatchSub()

            ' Sets the flag only; this class never reads it.
            StopBatch = True

        End Sub

#End Region

#Region "Commands"


        'RemoveSelectedFilesCommand
        Private _removeSelectedFilesCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property RemoveSelectedFilesCommand As RelayCommand
            Get
                Return If(_removeSelectedFilesCommand, ProcessService.AssignCommand(_removeSelectedFilesCommand, New RelayCommand(AddressOf RemoveSelectedFiles)))
            End Get
        End Property

        Private Sub RemoveSelectedFiles()

            ' Iterates over a copy, so SelectedItems may change while Files changes. Remove
            ' ignores entries that are not in Files.
            For Each x As WorkfolderEntity In SelectedItems.ToArray()

                Files.Remove(x)

            Next

        End Sub

        'RemoveNonSelectedFilesCommand
        Private _removeNonSelectedFilesCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property RemoveNonSelectedFilesCommand As RelayCommand
            Get
                Return If(_removeNonSelectedFilesCommand, ProcessService.AssignCommand(_removeNonSelectedFilesCommand, New RelayCommand(AddressOf RemoveNonSelectedFiles)))
            End Get
        End Property

        Private Sub RemoveNonSelectedFiles()

            ' The selection is copied before Clear. For example, Files A, B, C with only B
            ' selected becomes just B. The kept entries follow SelectedItems order, and each Add
            ' updates Status through the handler.
            Dim selectedItems_ = SelectedItems.ToArray()

            Files.Clear()

            selectedItems_.ToList().ForEach(Sub(x) Files.Add(x))

        End Sub

        'ClearListCommand
        Private _clearListCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property ClearListCommand As RelayCommand
            Get
                Return If(_clearListCommand, ProcessService.AssignCommand(_clearListCommand, New RelayCommand(AddressOf ClearList)))
            End Get
        End Property

        Private Sub ClearList()

            ' With Initialize done, the handler sets Status to "0".
            Files.Clear()

        End Sub

        'AddFilesCommand
        Private _addFilesCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property AddFilesCommand As RelayCommand
            Get
                Return If(_addFilesCommand, ProcessService.AssignCommand(_addFilesCommand, New RelayCommand(AddressOf AddFiles)))
            End Get
        End Property

        Private Sub AddFiles()

            ' The last chosen folder is read from and saved to the Visual Basic application
            ' settings store under this name, so the dialog reopens there.
            Dim iniFileSection As String = "FileListManager"

            Dim fbd As New Windows.Forms.FolderBrowserDialog With {
                .SelectedPath = GetSetting(iniFileSection, iniFileSection, "LastFolderOpen", 0)
            }

            ' A cancelled dialog or blank path returns with no change to the list or to the saved
            ' folder.
            If fbd.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse String.IsNullOrWhiteSpace(fbd.SelectedPath) Then

                Return

            End If

            SaveSetting(iniFileSection, iniFileSection, "LastFolderOpen", fbd.SelectedPath)

            ' The reply is used as a wildcard pattern, such as "*.dwg", and matched in the chosen
            ' folder and all its subfolders.
            Dim filter As String = InputBox("Scan extension", "Scan extension", "*")

            Dim files_ As String() = Directory.GetFiles(fbd.SelectedPath, filter, SearchOption.AllDirectories)

            ' Paths are sorted with the default string comparer and added one at a time.
            ' Duplicates are not checked, so scanning the same folder twice lists its files twice.
            For Each f As String In files_.OrderBy(Function(x) x)

                Files.Add(New WorkfolderEntity(f))

            Next

        End Sub


        'OpenFileCommand
        Private _openFileCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property OpenFileCommand As RelayCommand
            Get
                Return If(_openFileCommand, ProcessService.AssignCommand(_openFileCommand, New RelayCommand(AddressOf OpenFile)))
            End Get
        End Property

        Private Sub OpenFile()

            ' With no selected file, nothing happens.
            If SelectedFile IsNot Nothing Then

                Process.Start(SelectedFile.FullName)

            End If

        End Sub

        'OpenFolderAndSetFilenameToClipboard
        Private _openFolderAndSetFilenameToClipboardCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property OpenFolderAndSetFilenameToClipboardCommand As RelayCommand
            Get
                Return If(_openFolderAndSetFilenameToClipboardCommand, ProcessService.AssignCommand(_openFolderAndSetFilenameToClipboardCommand, New RelayCommand(AddressOf OpenFolderAndSetFilenameToClipboard)))
            End Get
        End Property

        Private Sub OpenFolderAndSetFilenameToClipboard()

            If SelectedFile IsNot Nothing Then

                ' Only the file name goes to the clipboard, for example "C:\work\a.dwg" gives
                ' "a.dwg". The containing folder is then started as a process.
                Windows.Clipboard.SetText(Path.GetFileName(SelectedFile.FullName))

                Process.Start(Path.GetDirectoryName(SelectedFile.FullName))

            End If

        End Sub

        'CopyPathsToClipBoardCommand
        Private _copyPathsToClipBoardCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property CopyPathsToClipBoardCommand As RelayCommand
            Get
                Return If(_copyPathsToClipBoardCommand, ProcessService.AssignCommand(_copyPathsToClipBoardCommand, New RelayCommand(AddressOf CopyPathsToClipBoard)))
            End Get
        End Property

        Private Sub CopyPathsToClipBoard()

            ' SelectedFile only gates the copy. The copied text holds every path in SelectedItems,
            ' one per line.
            If SelectedFile IsNot Nothing Then

                Windows.Clipboard.SetText(String.Join(Environment.NewLine, SelectedItems.Select(Function(x) x.FullName).ToArray()))

            End If

        End Sub

        'CopyFileNamesToClipBoardCommand
        Private _copyFileNamesToClipBoardCommand As RelayCommand

        <SuppressMessage("ReSharper", "VBPossiblyUnassignedProperty")>
        Public ReadOnly Property CopyFileNamesToClipBoardCommand As RelayCommand
            Get
                Return If(_copyFileNamesToClipBoardCommand, ProcessService.AssignCommand(_copyFileNamesToClipBoardCommand, New RelayCommand(AddressOf CopyFileNamesToClipBoard)))
            End Get
        End Property

        Private Sub CopyFileNamesToClipBoard()

            If SelectedFile IsNot Nothing Then

                ' Same as the path copy, but each line keeps only the name, so "C:\work\a.dwg"
                ' becomes "a.dwg".
                Windows.Clipboard.SetText(String.Join(Environment.NewLine, SelectedItems.Select(Function(x) Path.GetFileName(x.FullName)).ToArray()))

            End If

        End Sub


#End Region

    End Class

End Namespace
