' Drives a cascading row of WPF folder comboboxes for walking a Vault folder tree, plus shortcut
' comboboxes filled from a linked-folders XML file. After AddStartFolders, the first entry of
' VaultFolderComboboxes is the start-folder combobox. Choosing a folder in any combobox removes
' every combobox after it, and AddSubFolders then appends one that lists the chosen folder's
' children. Picking a shortcut runs LoadPath, which stores the target's folder chain in
' PreviousFoldersInPaths and rebuilds the start combobox, so each new level can preselect the next
' folder of that chain. The shared dictionaries keep lookups and selections across instances until
' logout, or until Initialize runs with restoring turned off.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports VDF = Autodesk.DataManagement.Client.Framework
Imports Zalnomex.Extension.Entensions

Namespace ViewModels
Public Class SelectFolderControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, eventArgs)
    End Sub

    'The combobox holding the Vault filesystem items
    Private _VaultFolderComboboxes As ObservableCollection(Of Views.Controls.FolderCombobox) = New ObservableCollection(Of Views.Controls.FolderCombobox)

    ''' <summary>
    ''' The setter also raises change notifications for the two commands, so bound buttons read them
    ''' again.
    ''' </summary>
    Public Property VaultFolderComboboxes As ObservableCollection(Of Views.Controls.FolderCombobox)
        Get
            Return _VaultFolderComboboxes
        End Get
        Set(ByVal value As ObservableCollection(Of Views.Controls.FolderCombobox))
            If Equals(VaultFolderComboboxes, value) Then Return
            _VaultFolderComboboxes = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(BrowseUpOneFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VaultFolderComboboxes)))
        End Set
    End Property

    Private _VaultShortcutFolderComboboxes As ObservableCollection(Of Views.Controls.FolderCombobox) = New ObservableCollection(Of Views.Controls.FolderCombobox)

    Public Property VaultShortcutFolderComboboxes As ObservableCollection(Of Views.Controls.FolderCombobox)
        Get
            Return _VaultShortcutFolderComboboxes
        End Get
        Set(ByVal value As ObservableCollection(Of Views.Controls.FolderCombobox))
            If Equals(VaultShortcutFolderComboboxes, value) Then Return
            _VaultShortcutFolderComboboxes = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VaultShortcutFolderComboboxes)))
        End Set
    End Property

    'Holding the path to the selected folder, used to preselect a folder if the viewmodel
    ' is initialized again
    Private Shared Property PreviousFoldersInPaths As List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity) = New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

    ''' <summary>
    ''' Shared cache that maps a target folder's EntityIterationId to the folder chain returned by
    ''' GetFoldersInPath, so repeated shortcut loads skip the service call.
    ''' </summary>
    Private Shared Property StoredFolderPaths As Dictionary(Of Long, IEnumerable(Of IEntity)) = New Dictionary(Of Long, IEnumerable(Of IEntity))

    ''' <summary>
    ''' Shared cache from start-folder path string to its Entity, which is looked up only once;
    ''' later start comboboxes receive the same Entity object.
    ''' </summary>
    Public Shared Property StartFolders As Dictionary(Of String, Models.Entity) = New Dictionary(Of String, Models.Entity)

    ''' <summary>
    ''' Shared cache keyed by the converted shortcuts XML path; the value is the Entities collection
    ''' of the first shortcut combobox built for that file, with display names already set.
    ''' </summary>
    Public Shared Property VaultExplorerLinkedFolders As Dictionary(Of String, IEnumerable(Of Models.Entity)) = New Dictionary(Of String, IEnumerable(Of Models.Entity))

    Private _StartFoldersComboBox As FolderCombobox

    ''' <summary>
    ''' Holds the combobox that AddStartFolders creates; Initialize and LoadPath search its entities
    ''' to find the first folder to preselect.
    ''' </summary>
    Private Property StartFoldersComboBox As FolderCombobox
        Get
            Return _StartFoldersComboBox
        End Get
        Set(value As FolderCombobox)
            If Equals(_StartFoldersComboBox, value) Then Return
            _StartFoldersComboBox = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(StartFoldersComboBox)))
        End Set
    End Property

    Private _AutoExpandSelectSubFolder As Boolean

    ''' <summary>
    ''' When False, AddSubFolders stops after adding a child combobox, unless a stored path gives it
    ''' a folder to preselect.
    ''' </summary>
    Private Property AutoExpandSelectSubFolder As Boolean
        Get
            Return _AutoExpandSelectSubFolder
        End Get
        Set(value As Boolean)
            If _AutoExpandSelectSubFolder = value Then Return
            _AutoExpandSelectSubFolder = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AutoExpandSelectSubFolder)))
        End Set
    End Property

    Private _AutoExpandSelectSubFolderOnShortcutSelection As Boolean = True

    ''' <summary>
    ''' On each shortcut selection, AutoExpandSelectSubFolderOnTimeBlock is set to the inverse of
    ''' this value, so True lets the drop-down open at the end of the loaded path.
    ''' </summary>
    Public Property AutoExpandSelectSubFolderOnShortcutSelection As Boolean
        Get
            Return _AutoExpandSelectSubFolderOnShortcutSelection
        End Get
        Set(value As Boolean)
            If _AutoExpandSelectSubFolderOnShortcutSelection = value Then Return
            _AutoExpandSelectSubFolderOnShortcutSelection = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AutoExpandSelectSubFolderOnShortcutSelection)))
        End Set
    End Property

    Private _AutoExpandSelectSubFolderOnTimeBlock As Boolean

    ''' <summary>
    ''' One-shot flag: while True, the next AddSubFolders that reaches the auto-expand step skips
    ''' opening the drop-down, and that step always sets it back to False.
    ''' </summary>
    Public Property AutoExpandSelectSubFolderOnTimeBlock As Boolean
        Get
            Return _AutoExpandSelectSubFolderOnTimeBlock
        End Get
        Set(value As Boolean)
            If _AutoExpandSelectSubFolderOnTimeBlock = value Then Return
            _AutoExpandSelectSubFolderOnTimeBlock = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AutoExpandSelectSubFolderOnTimeBlock)))
        End Set
    End Property

    Private _StartFolderPaths As IEnumerable(Of String)

    ''' <summary>
    ''' Kept so that LoadPath can rebuild the start combobox from the same list that Initialize
    ''' received.
    ''' </summary>
    Public Property StartFolderPaths As IEnumerable(Of String)
        Get
            Return _StartFolderPaths
        End Get
        Set(value As IEnumerable(Of String))
            If Equals(StartFolderPaths, value) Then Return
            _StartFolderPaths = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(StartFolderPaths)))
        End Set
    End Property

    Private _SelectVaultFolderViaShortcutVisible As Boolean = True

    Public Property SelectVaultFolderViaShortcutVisible As Boolean
        Get
            Return _SelectVaultFolderViaShortcutVisible
        End Get
        Set(value As Boolean)
            If _SelectVaultFolderViaShortcutVisible = value Then Return
            _SelectVaultFolderViaShortcutVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectVaultFolderViaShortcutVisible)))
        End Set
    End Property

    Private _SelectVaultFolderVisible As Boolean = True

    Public Property SelectVaultFolderVisible As Boolean
        Get
            Return _SelectVaultFolderVisible
        End Get
        Set(value As Boolean)
            If _SelectVaultFolderVisible = value Then Return
            _SelectVaultFolderVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectVaultFolderVisible)))
        End Set
    End Property

    Private _CreateNewFolderVisible As Boolean = False

    Public Property CreateNewFolderVisible As Boolean
        Get
            Return _CreateNewFolderVisible
        End Get
        Set(value As Boolean)
            If _CreateNewFolderVisible = value Then Return
            _CreateNewFolderVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderVisible)))
        End Set
    End Property

    Private _CreateNewFolderEnabled As Boolean = False

    Public Property CreateNewFolderEnabled As Boolean
        Get
            Return _CreateNewFolderEnabled
        End Get
        Set(value As Boolean)
            If _CreateNewFolderEnabled = value Then Return
            _CreateNewFolderEnabled = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderEnabled)))
        End Set
    End Property

    Private _BrowseUpOneFolderEnabled As Boolean = False

    Public Property BrowseUpOneFolderEnabled As Boolean
        Get
            Return _BrowseUpOneFolderEnabled
        End Get
        Set(value As Boolean)
            If _BrowseUpOneFolderEnabled = value Then Return
            _BrowseUpOneFolderEnabled = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(BrowseUpOneFolderEnabled)))
        End Set
    End Property

    Private _BrowseUpOneFolderVisible As Boolean = False

    Public Property BrowseUpOneFolderVisible As Boolean
        Get
            Return _BrowseUpOneFolderVisible
        End Get
        Set(value As Boolean)
            If _BrowseUpOneFolderVisible = value Then Return
            _BrowseUpOneFolderVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(BrowseUpOneFolderVisible)))
        End Set
    End Property

    Private _GoToWorkFolderVisible As Boolean = False

    Public Property GoToWorkFolderVisible As Boolean
        Get
            Return _GoToWorkFolderVisible
        End Get
        Set(value As Boolean)
            If _GoToWorkFolderVisible = value Then Return
            _GoToWorkFolderVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(GoToWorkFolderVisible)))
        End Set
    End Property

    Private __selectedFolder As Folder

    ''' <summary>
    ''' Inner backing property; it also notifies SelectedFolder so that bindings to either name
    ''' refresh.
    ''' </summary>
    Private Property _selectedFolder As Folder
        Get
            Return __selectedFolder
        End Get
        Set(value As Folder)
            If Equals(__selectedFolder, value) Then Return
            __selectedFolder = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedFolder)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_selectedFolder)))
        End Set
    End Property

    Public Property SelectedFolder As Folder
        Get
            Return _selectedFolder
        End Get
        Set(value As Folder)
            If Equals(SelectedFolder, value) Then Return
            _selectedFolder = value
            ' The Vault path becomes a local path by textual replacement. For example,
            ' "$/Designs/Parts" with work folder "C:\Work\" gives "C:\Work\/Designs/Parts", then
            ' "C:\Work\\Designs\Parts", then "C:\Work\Designs\Parts". Only the leading "$" of the
            ' root is replaced.
            SelectedFolderLocalPath = If(SelectedFolder.FullName.StartsWith("$"), VaultService.WorkFolder & SelectedFolder.FullName.Substring(1), SelectedFolder.FullName).Replace("/", "\").Replace("\\", "\")
            GoToWorkFolderVisible = Not SelectedFolder Is Nothing

            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CreateNewFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedFolder)))
        End Set
    End Property

    Private _SelectedFolderLocalPath As String

    Public Property SelectedFolderLocalPath As String
        Get
            Return _SelectedFolderLocalPath
        End Get
        Set(value As String)
            If String.Equals(_SelectedFolderLocalPath, value, StringComparison.Ordinal) Then Return
            _SelectedFolderLocalPath = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(GoToWorkFolderCommand)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedFolderLocalPath)))
        End Set
    End Property

    ''' <summary>
    ''' Shared service instance used for folder lookups, the work folder, the connection and the
    ''' connection-change event.
    ''' </summary>
    Public Shared Property VaultService As VaultService = VaultService.Instance

    Private _StorePreviousFolderSelections As Boolean

    Public Property StorePreviousFolderSelections As Boolean
        Get
            Return _StorePreviousFolderSelections
        End Get
        Set(value As Boolean)
            If _StorePreviousFolderSelections = value Then Return
            _StorePreviousFolderSelections = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(StorePreviousFolderSelections)))
        End Set
    End Property

    'Member to store if the vault change event has been handled
    Private Shared Property VaultChangedEventHandled As Boolean = False

#Region "Command bindings"

    Private _browseUpOneFolderCommand As RelayCommand
    Private _createNewFolderCommand As RelayCommand
    Private _goToWorkFolderCommand As RelayCommand

#End Region

#Region "Vault logout handling"

    ''' <summary>
    ''' Only a LogOut change acts, clearing the shared caches, because cached folders and paths
    ''' belong to the old connection.
    ''' </summary>
    Private Sub OnVaultConnectionChanged(ByVal sender As Object,
                                         ByVal e As ConnectionEventArgs,
                                         ByVal connectionState As VaultConnectionChange)

        If connectionState = VaultConnectionChange.LogOut Then ClearPreviousSelections()
    End Sub

#End Region

    ''' <summary>
    ''' The sender is read late bound, so it must expose ViewModel.SelectedEntity.Entity. The flag
    ''' is set before LoadPath so that the drop-down decision at the end of the cascade follows the
    ''' shortcut setting.
    ''' </summary>
    Private Sub ShortCutFolderSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Set auto expand to false for next and own selected items
        AutoExpandSelectSubFolderOnTimeBlock = Not AutoExpandSelectSubFolderOnShortcutSelection

        LoadPath(sender.ViewModel.SelectedEntity.Entity)
    End Sub

#Region "Methods"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Callers must run this before the control is used, because it builds the start and shortcut
    ''' comboboxes and wires every handler.
    ''' </summary>
    Public Sub Initialize(mainControl As Views.Controls.SelectFolderControl,
                          folderShortCutsXmlPath As String,
                          startFolderPathList As IEnumerable(Of String),
                          expandSelectSubFolder As Boolean,
                          restorePreviousFolderSelections As Boolean,
                          enableCreateNewFolder As Boolean,
                          expandSelectSubFolderOnShortcutSelection As Boolean,
                          enableOneUpFolder As Boolean)

        AddLogInEventHandler()

        BrowseUpOneFolderEnabled = enableOneUpFolder
        CreateNewFolderEnabled = enableCreateNewFolder
        AutoExpandSelectSubFolderOnShortcutSelection = expandSelectSubFolderOnShortcutSelection
        StorePreviousFolderSelections = restorePreviousFolderSelections

        ' Assigned before any combobox exists, so AddSubFolders sees the final value during the
        ' first cascade.
        AutoExpandSelectSubFolder = expandSelectSubFolder
        StartFolderPaths = startFolderPathList

        'restore previous item selection only if enabled
        If Not StorePreviousFolderSelections Then
            ClearPreviousSelections()
        End If

        ' Attached before AddStartFolders adds comboboxes, so the visibility of the browse-up and
        ' new-folder buttons is recomputed with each change.
        AddHandler VaultFolderComboboxes.CollectionChanged, AddressOf VaultFolderComboboxesCollectionChanged

        AddStartFolders(startFolderPathList)
        AddShortCuts(folderShortCutsXmlPath)

        'If we have preselected folders, one of the Shortcuts is automatically selected
        'To prevent this, we clear the preselection here by setting one the "Up Date Selection in Timeblock"
        ' to true
        If PreviousFoldersInPaths.Any() Then
            AutoExpandSelectSubFolderOnTimeBlock = True
            ' Picks the first folder in the stored chain, in stored order, that is also one of the
            ' start folders. For a chain of $, Designs and Parts with Designs as a start folder,
            ' Designs is selected.
            Dim preSelectFolder = PreviousFoldersInPaths.FirstOrDefault(Function(x) StartFoldersComboBox.ViewModel.Entities.Any(Function(x2) x.EntityIterationId = x2.Entity.EntityIterationId))
            If Not preSelectFolder Is Nothing Then StartFoldersComboBox.ViewModel.SelectedEntityId = preSelectFolder.EntityIterationId
        End If
    End Sub

    ''' <summary>
    ''' Shared: this empties the caches for every instance, so the next lookups go back to the Vault
    ''' service.
    ''' </summary>
    Public Shared Sub ClearPreviousSelections()
        PreviousFoldersInPaths.Clear()
        StoredFolderPaths.Clear()
        StartFolders.Clear()
        VaultExplorerLinkedFolders.Clear()
    End Sub

    Private Sub AddShortCuts(shortCutsXmlPath As String)
        ' The converted path is used both to load the file and as the cache key, so different
        ' spellings that convert to the same path share one entry.
        shortCutsXmlPath = VaultService.ToStaticPath(shortCutsXmlPath)

        Dim shortcutCombobox As FolderCombobox = New FolderCombobox()

        shortcutCombobox.ViewModel.EntityNameVisible = False
        shortcutCombobox.ViewModel.EntityDisplayNameVisible = True

        ' Each shortcut combobox after the first gets a 2-unit top margin to separate it from the
        ' one above.
        If VaultShortcutFolderComboboxes.Any() Then
            shortcutCombobox.Margin = New Thickness(0, 2, 0, 0)
        End If

        VaultShortcutFolderComboboxes.Add(shortcutCombobox)

        If Not VaultExplorerLinkedFolders.ContainsKey(shortCutsXmlPath) Then

            ' On the first load of a file, the linked folders are added and each resulting entity
            ' gets its display name by matching EntityIterationId against the returned dictionary.
            Dim linkedFoldersDictionary As Dictionary(Of Folder, String) = VaultService.GetLinkedFoldersAndDisplayNames(shortCutsXmlPath)
            shortcutCombobox.ViewModel.AddFolders(linkedFoldersDictionary.Keys.ToArray)

            For Each entity As Models.Entity In shortcutCombobox.ViewModel.Entities
                entity.EntityDisplayName = linkedFoldersDictionary.First(Function(x) x.Key.EntityIterationId = entity.Entity.EntityIterationId).Value
            Next

            VaultExplorerLinkedFolders.Add(shortCutsXmlPath, shortcutCombobox.ViewModel.Entities)
        Else
            ' Later loads reuse the cached entities, so the XML file is not read again.
            shortcutCombobox.ViewModel.AddFolders(VaultExplorerLinkedFolders(shortCutsXmlPath))
        End If

        AddHandler shortcutCombobox.SelectionChanged, AddressOf ShortCutFolderSelectionChanged
    End Sub

    ''' <summary>
    ''' Rebuilds the whole cascade: every combobox is removed and a fresh start combobox is added,
    ''' so any subfolder levels must be recreated by selection.
    ''' </summary>
    Public Sub AddStartFolders(folderPaths As IEnumerable(Of String))
        'Reload the propertygrid
        VaultFolderComboboxes.Clear()

        'Add all folders and pin the selection combobox
        StartFoldersComboBox = New FolderCombobox
        VaultFolderComboboxes.Add(StartFoldersComboBox)

        For Each startFolderPath As String In folderPaths

            If Not StartFolders.ContainsKey(startFolderPath) Then

                ' The folder is fetched from the document service only on a cache miss; the entity
                ' that AddFolders appends last is stored for reuse.
                Dim folderArray = VaultService.Connection.WebServiceManager.DocumentService.GetFolderByPath(startFolderPath).ToFolder.ToSingleArray

                StartFoldersComboBox.ViewModel.AddFolders(folderArray)
                StartFolders.Add(startFolderPath, StartFoldersComboBox.ViewModel.Entities.Last)
            Else
                ' On a cache hit, the stored Entity is added directly, which bypasses AddFolders.
                StartFoldersComboBox.ViewModel.Entities.Add(StartFolders(startFolderPath))
            End If
        Next

        ' The handler is attached to each new start combobox, so a selection there starts the
        ' subfolder cascade.
        AddHandler StartFoldersComboBox.SelectionChanged, AddressOf SelectedFolderChanged
    End Sub

    Private Sub AddLogInEventHandler()

        'Add a handler for ther vault connection state changed
        'needs to be only once added
        If Not VaultChangedEventHandled Then
            ' The shared flag makes only the first instance subscribe. The handler only calls the
            ' shared ClearPreviousSelections, so the result does not depend on which instance is
            ' subscribed.
            AddHandler VaultService.OnVaultConnetionChanged, AddressOf OnVaultConnectionChanged
            VaultChangedEventHandled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses counts: with the start combobox and two child levels (3 comboboxes), browse-up may
    ''' show. With 2 comboboxes, only new-folder may show. Each also needs its enable flag.
    ''' </summary>
    Public Sub VaultFolderComboboxesCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        'For some reason this event hander is called if the selection in any combo box has been changed
        'So check whether the combo box number has been changed to react on it
        BrowseUpOneFolderVisible = BrowseUpOneFolderEnabled AndAlso VaultFolderComboboxes.Count > 2
        CreateNewFolderVisible = CreateNewFolderEnabled AndAlso VaultFolderComboboxes.Count > 1

    End Sub

    ''' <summary>
    ''' Sets the one-shot flag from the caller instead of from the shortcut setting, then loads the
    ''' path.
    ''' </summary>
    Public Sub LoadPath(targetFolder As IEntity, expandSelectSubFolderOnTimeBlock As Boolean)
        'Set the PreviousFoldersInPath variable with the explicitly set SelectSubFolder
        Me.AutoExpandSelectSubFolderOnTimeBlock = expandSelectSubFolderOnTimeBlock
        LoadPath(targetFolder)
    End Sub

    ''' <summary>
    ''' Clears the stored chain before filling it, so only the new target's chain drives the
    ''' preselection.
    ''' </summary>
    Public Sub LoadPath(targetFolder As IEntity)
        PreviousFoldersInPaths.Clear()

        If Not StoredFolderPaths.ContainsKey(targetFolder.EntityIterationId) Then

            Dim result = VaultService.GetFoldersInPath(targetFolder, False)
            StoredFolderPaths.Add(targetFolder.EntityIterationId, DirectCast(result, IEnumerable(Of IEntity)))
        End If

        ' The cached chain is copied into PreviousFoldersInPaths; AddSubFolders clears it once the
        ' last folder of the chain is selected.
        PreviousFoldersInPaths.AddRange(StoredFolderPaths(targetFolder.EntityIterationId))

        ' Rebuilding the start combobox removes all child levels, so the path is restored from the
        ' top.
        AddStartFolders(StartFolderPaths)

        ' Same matching as in Initialize: the earliest folder in the chain that is a start folder
        ' is selected. The following levels are preselected by AddSubFolders when their
        ' SelectionChanged events arrive.
        Dim preSelectFolder = PreviousFoldersInPaths.FirstOrDefault(Function(x) StartFoldersComboBox.ViewModel.Entities.Any(Function(x2) x.EntityIterationId = x2.Entity.EntityIterationId))

        If Not preSelectFolder Is Nothing Then StartFoldersComboBox.ViewModel.SelectedEntityId = preSelectFolder.EntityIterationId
    End Sub

    ''' <summary>
    ''' Lets a caller seed the chain before Initialize so that the control opens on that folder;
    ''' Initialize clears it again when restoring is off.
    ''' </summary>
    Public Shared Sub ReloadPreviousFolder(initialFolder As IEntity)
        PreviousFoldersInPaths.Clear()
        PreviousFoldersInPaths.AddRange(VaultService.GetFoldersInPath(initialFolder, False))
    End Sub

    Public Shared Sub ReloadPreviousFolder(folders As IEnumerable(Of IEntity))
        PreviousFoldersInPaths.Clear()
        PreviousFoldersInPaths.AddRange(folders)
    End Sub

    ''' <summary>
    ''' Removes every combobox after index. With 5 comboboxes and index 1, the loop runs for i = 2,
    ''' 3 and 4, so 3 are removed and 2 stay. The upper bound is read once, before any removal.
    ''' </summary>
    Private Sub ClearComboBoxes(index As Integer)
        ' IndexOf returns -1 for a combobox that is no longer in the collection, and then nothing
        ' is removed.
        If index = -1 Then Exit Sub
        Dim fromIndex As Integer = index + 1

        For i As Integer = fromIndex To VaultFolderComboboxes.Count - 1
            VaultFolderComboboxes.Remove(VaultFolderComboboxes.Last)
        Next
    End Sub

    ''' <summary>
    ''' The selected folder is set before AddSubFolders runs, because AddSubFolders reads the
    ''' children of SelectedFolder and not those of the sender.
    ''' </summary>
    Private Sub SelectedFolderChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim changedCombobox As FolderCombobox = DirectCast(sender, FolderCombobox)

        ' A cleared selection leaves the selected folder and the later comboboxes unchanged.
        If changedCombobox.ViewModel.SelectedEntity Is Nothing Then Exit Sub
        SelectedFolder = DirectCast(changedCombobox.ViewModel.SelectedEntity.Entity, Folder)
        ClearComboBoxes(VaultFolderComboboxes.IndexOf(changedCombobox))
        AddSubFolders(changedCombobox)
    End Sub

    'Add subfolders to the ProjectFolderCombobox based on the selected item in the project folder combobox
    Public Sub AddSubFolders(ByVal parentFolderCombobox As FolderCombobox)
        ' Appends one child combobox for the current SelectedFolder. It either continues a stored
        ' path or applies the auto-expand settings.
        Dim subFolders As IEnumerable(Of Folder)

        'If the previous folders now shows (vault browser) the last item in PrevousFolderInPaths 
        ' clear it, so next time we cant say anything from here
        If Not parentFolderCombobox.ViewModel.SelectedEntity Is Nothing AndAlso PreviousFoldersInPaths.Any AndAlso parentFolderCombobox.ViewModel.SelectedEntity.Entity.EntityIterationId = PreviousFoldersInPaths.Last.EntityIterationId Then
            PreviousFoldersInPaths.Clear()
        End If

        ' The children are read from SelectedFolder, which SelectedFolderChanged set from this
        ' same combobox just before.
        subFolders = VaultService.Connection.FolderManager.GetChildFolders(SelectedFolder, False, False)

        ' A folder with no children adds no combobox, so the cascade ends and the auto-expand
        ' flags are left as they are.
        If subFolders Is Nothing OrElse Not subFolders.Any() Then Exit Sub

        Dim subFolderCombobox As FolderCombobox = New FolderCombobox()

        subFolderCombobox.ViewModel.AddFolders(subFolders)
        AddHandler subFolderCombobox.SelectionChanged, AddressOf SelectedFolderChanged
        VaultFolderComboboxes.Add(subFolderCombobox)

        'if we have previous stored items, select the next one in the path
        Dim preSelectFolder = PreviousFoldersInPaths.FirstOrDefault(Function(x) subFolders.Any(Function(x2) x.EntityIterationId = x2.EntityIterationId))

        ' While a stored path is being restored, the preselection ends this step, so no drop-down
        ' opens and the one-shot flag stays set for the end of the path.
        If Not preSelectFolder Is Nothing Then
            subFolderCombobox.ViewModel.SelectedEntityId = preSelectFolder.EntityIterationId
            Exit Sub
        End If

        If Not AutoExpandSelectSubFolder Then Exit Sub

        ' Opening the drop-down invites the user to pick the next level at once, unless the
        ' one-shot flag blocks it.
        If Not AutoExpandSelectSubFolderOnTimeBlock Then
            subFolderCombobox.EntityCombobox.IsDropDownOpen = True
        End If

        ' Reset here, so only one drop-down opening is ever skipped per setting of the flag.
        AutoExpandSelectSubFolderOnTimeBlock = False

    End Sub

#End Region

#Region "Commands"

    Public ReadOnly Property BrowseUpOneFolderCommand As RelayCommand
        Get
            ' The command is created through AssignCommand and kept in the backing field.
            Return AssignCommand(Of RelayCommand)(_browseUpOneFolderCommand, New RelayCommand(AddressOf BrowseUpOneFolder))
        End Get
    End Property

    ''' <summary>
    ''' Drops the deepest combobox and makes the selection of the new last combobox the selected
    ''' folder. The visibility rule keeps at least two comboboxes after the removal.
    ''' </summary>
    Private Sub BrowseUpOneFolder()

        VaultFolderComboboxes.Remove(VaultFolderComboboxes.Last)
        Me.SelectedFolder = DirectCast(VaultFolderComboboxes.Last.ViewModel.SelectedEntity.Entity, Folder)
    End Sub

    Public ReadOnly Property CreateNewFolderCommand As RelayCommand
        Get
            Return AssignCommand(Of RelayCommand)(_createNewFolderCommand, New RelayCommand(AddressOf CreateNewFolder))
        End Get

    End Property

    ''' <summary>
    ''' Opens a modal dialog for a child of SelectedFolder. On OK, it puts the new folder into the
    ''' cascade and selects it.
    ''' </summary>
    Private Sub CreateNewFolder()
        Dim newFolderDialog = New NewFolderWindow(SelectedFolder)

        SetCurrentProcessAsWindowOwner(newFolderDialog)
        newFolderDialog.ShowDialog()

        ' A dialog that is cancelled or closed leaves the cascade unchanged.
        If newFolderDialog.ViewModel.DialogResult = DialogResult.OK Then

            Dim newFolder = newFolderDialog.NewFolderControl.ViewModel.NewFolder

            'If the last combobox does not hold the selected folder, it lists the subfolders of the
            ' selected folder, so the new folder is added there. Otherwise a new combobox is added.
            If Not VaultFolderComboboxes.Last.ViewModel.Entities.Any(Function(x) x.Entity.EntityIterationId = SelectedFolder.EntityIterationId) Then
                VaultFolderComboboxes.Last.ViewModel.Entities.Add(New Models.Entity(newFolder))
                VaultFolderComboboxes.Last.ViewModel.SelectedEntityId = newFolder.EntityIterationId
            Else
                ' The selected folder sits in the last combobox, so no level lists its children
                ' yet. A new combobox holding only the new folder is added and wired like the
                ' others.
                Dim newCombobox = New FolderCombobox
                newCombobox.ViewModel.AddFolders(newFolder.ToSingleArray)
                newCombobox.ViewModel.SelectedEntityId = newFolder.EntityIterationId
                AddHandler newCombobox.SelectionChanged, AddressOf SelectedFolderChanged
                VaultFolderComboboxes.Add(newCombobox)
            End If
        End If
    End Sub

    Public ReadOnly Property GoToWorkFolderCommand As RelayCommand
        Get
            Return AssignCommand(Of RelayCommand)(_goToWorkFolderCommand, New RelayCommand(AddressOf GoToWorkFolder))
        End Get

    End Property

    ''' <summary>
    ''' The local folder mapped in the SelectedFolder setter is created if needed, then the path is
    ''' handed to the shell through Process.Start.
    ''' </summary>
    Private Sub GoToWorkFolder()
        FileService.CreateDir(SelectedFolderLocalPath, False)
        Process.Start(SelectedFolderLocalPath)
    End Sub

#End Region

End Class
End Namespace
