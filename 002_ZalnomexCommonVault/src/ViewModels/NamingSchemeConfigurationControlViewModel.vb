' Editor view model for a list of naming schemes and their scheme items. Setting NamingSchemes
' selects the first scheme, and setting SelectedNamingSchemeItem rebuilds NamingSchemeItemControls
' from ConfigurationService. Commands open add dialogs, remove or reorder items within the
' selected scheme, and copy or paste whole scheme lists through CopiedNamingSchemes, which is
' shared by every instance. The two Enable flags are forwarded to the item add dialog's view
' model.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
Public Class NamingSchemeConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shared across all instances, so a list copied in one editor can be pasted into another.
    ''' </summary>
    Public Shared Property CopiedNamingSchemes As New ObservableCollection(Of NamingSchemeBase)

    ''' <summary>
    ''' Both default to False and are copied onto a new NamingSchemeItemAddWindow's view model each
    ''' time an item is added.
    ''' </summary>
    Public Property EnableModelStateNamingSchemeItem As Boolean = False
    Public Property EnableVaultPropertyParentItemNamingSchemeItem As Boolean = False

    Private Property _selectedNamingScheme As NamingSchemeBase
    ''' <summary>
    ''' Selected naming scheme.
    ''' </summary>
    Public Property SelectedNamingScheme As NamingSchemeBase
        Get
            Return _selectedNamingScheme
        End Get
        Set(ByVal value As NamingSchemeBase)
            ' Notify property.
            _selectedNamingScheme = value
        End Set
    End Property

    Private Property _namingSchemes As ObservableCollection(Of NamingSchemeBase)
    ''' <summary>
    ''' Naming schemes.
    ''' </summary>
    Public Property NamingSchemes As ObservableCollection(Of NamingSchemeBase)
        Get
            ' The getter never returns Nothing: an unset or Nothing field is replaced with a new
            ' empty collection on read.
            If _namingSchemes Is Nothing Then
                _namingSchemes = New ObservableCollection(Of NamingSchemeBase)
            End If

            Return _namingSchemes
        End Get
        Set(ByVal value As ObservableCollection(Of NamingSchemeBase))
            ' Notify property.
            _namingSchemes = value

            ' Assign selected naming scheme.
            If _namingSchemes IsNot Nothing Then
                ' Selects the first scheme, or Nothing for an empty collection; when Nothing is
                ' assigned, the previous selection is kept.
                SelectedNamingScheme = _namingSchemes.FirstOrDefault()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds whatever objects ConfigurationService returns for the selected item, in that order.
    ''' </summary>
    Public Property NamingSchemeItemControls As New ObservableCollection(Of Object)

    Private Property _selectedNamingSchemeItem As NamingSchemeItemBase
    ''' <summary>
    ''' Selected naming scheme item.
    ''' </summary>
    Public Property SelectedNamingSchemeItem As NamingSchemeItemBase
        Get
            Return _selectedNamingSchemeItem
        End Get
        Set(ByVal value As NamingSchemeItemBase)
            ' Notify property.
            _selectedNamingSchemeItem = value

            ' Process configuration controls.
            NamingSchemeItemControls.Clear()
            ' Controls are cleared before the check, so assigning Nothing leaves the collection
            ' empty.
            If _selectedNamingSchemeItem IsNot Nothing Then
                For Each _configurationControl In Services.ConfigurationService.ToCommonConfigurationControls(_selectedNamingSchemeItem)
                    NamingSchemeItemControls.Add(_configurationControl)
                Next
            End If
        End Set
    End Property

    Private _addNamingSchemeItemCommand As RelayCommand
    Public ReadOnly Property AddNamingSchemeItemCommand As RelayCommand
        Get
            ' The cached field is returned if set; otherwise a new RelayCommand that ignores its
            ' parameter is passed with the field to ProcessService.AssignCommand, and that call's
            ' result is returned. The other commands below follow the same pattern.
            Return If(_addNamingSchemeItemCommand, ProcessService.AssignCommand(_addNamingSchemeItemCommand, New RelayCommand(Sub(parameter) AddNamingSchemeItem())))
        End Get
    End Property
    ''' <summary>
    ''' Does nothing without a selected scheme. The dialog is modal, so its result is read only
    ''' after it closes; on Ok the chosen item is appended to the end of the selected scheme's
    ''' items, and any other result adds nothing.
    ''' </summary>
    Private Sub AddNamingSchemeItem()
        If SelectedNamingScheme IsNot Nothing Then
            ' Create new item window.
            Dim _namingSchemeItemAddWindow As New NamingSchemeItemAddWindow()
            _namingSchemeItemAddWindow.ViewModel.EnableModelStateNamingSchemeItem = EnableModelStateNamingSchemeItem
            _namingSchemeItemAddWindow.ViewModel.EnableVaultPropertyParentItemNamingSchemeItem = EnableVaultPropertyParentItemNamingSchemeItem
            _namingSchemeItemAddWindow.ShowDialog()

            ' Check dialog result.
            If _namingSchemeItemAddWindow.ViewModel.DialogResult = DialogResult.Ok Then
                SelectedNamingScheme.SchemeItems.Add(_namingSchemeItemAddWindow.ViewModel.SelectedNamingSchemeItem)
            End If
        End If
    End Sub

    Private _removeNamingSchemeItemCommand As RelayCommand
    Public ReadOnly Property RemoveNamingSchemeItemCommand As RelayCommand
        Get
            Return If(_removeNamingSchemeItemCommand, ProcessService.AssignCommand(_removeNamingSchemeItemCommand, New RelayCommand(Sub(parameter) RemoveNamingSchemeItem())))
        End Get
    End Property
    ''' <summary>
    ''' Only SchemeItems changes here; the selected item and NamingSchemeItemControls keep their
    ''' values.
    ''' </summary>
    Private Sub RemoveNamingSchemeItem()
        If SelectedNamingSchemeItem IsNot Nothing Then
            SelectedNamingScheme.SchemeItems.Remove(SelectedNamingSchemeItem)
        End If
    End Sub

    Private _addNamingSchemeCommand As RelayCommand
    Public ReadOnly Property AddNamingSchemeCommand As RelayCommand
        Get
            Return If(_addNamingSchemeCommand, ProcessService.AssignCommand(_addNamingSchemeCommand, New RelayCommand(Sub(parameter) AddNamingScheme())))
        End Get
    End Property
    ''' <summary>
    ''' Needs no selection, unlike adding an item. On Ok the dialog's name template is appended and,
    ''' as the last entry, becomes the selected scheme.
    ''' </summary>
    Private Sub AddNamingScheme()
        ' Create new item window.
        Dim _namingSchemeAddWindow As New NamingSchemeAddWindow()
        _namingSchemeAddWindow.ShowDialog()

        ' Check dialog result.
        If _namingSchemeAddWindow.ViewModel.DialogResult = DialogResult.Ok Then
            NamingSchemes.Add(_namingSchemeAddWindow.ViewModel.SelectedNamingSchemeNameTemplate)
            SelectedNamingScheme = NamingSchemes.Last()
        End If
    End Sub

    Private _removeNamingSchemeCommand As RelayCommand
    Public ReadOnly Property RemoveNamingSchemeCommand As RelayCommand
        Get
            Return If(_removeNamingSchemeCommand, ProcessService.AssignCommand(_removeNamingSchemeCommand, New RelayCommand(Sub(parameter) RemoveNamingScheme())))
        End Get
    End Property
    ''' <summary>
    ''' Only the collection changes; SelectedNamingScheme keeps its value.
    ''' </summary>
    Private Sub RemoveNamingScheme()
        If SelectedNamingScheme IsNot Nothing Then
            NamingSchemes.Remove(SelectedNamingScheme)
        End If
    End Sub

    Private _moveNamingSchemeItemUpCommand As RelayCommand
    Public ReadOnly Property MoveNamingSchemeItemUpCommand As RelayCommand
        Get
            Return If(_moveNamingSchemeItemUpCommand, ProcessService.AssignCommand(_moveNamingSchemeItemUpCommand, New RelayCommand(Sub(parameter) MoveNamingSchemeItemUp())))
        End Get
    End Property
    Private Sub MoveNamingSchemeItemUp()
        If SelectedNamingSchemeItem IsNot Nothing Then
            ' Reorders the selected scheme's SchemeItems through CollectionService.MoveUp; the
            ' down command works the same way with MoveDown.
            Call CollectionService.MoveUp(SelectedNamingSchemeItem, SelectedNamingScheme.SchemeItems)
        End If
    End Sub

    Private _moveNamingSchemeItemDownCommand As RelayCommand
    Public ReadOnly Property MoveNamingSchemeItemDownCommand As RelayCommand
        Get
            Return If(_moveNamingSchemeItemDownCommand, ProcessService.AssignCommand(_moveNamingSchemeItemDownCommand, New RelayCommand(Sub(parameter) MoveNamingSchemeItemDown())))
        End Get
    End Property
    Private Sub MoveNamingSchemeItemDown()
        If SelectedNamingSchemeItem IsNot Nothing Then
            Call CollectionService.MoveDown(SelectedNamingSchemeItem, SelectedNamingScheme.SchemeItems)
        End If
    End Sub

    Private _copyListCommand As RelayCommand
    Public ReadOnly Property CopyListCommand As RelayCommand
        Get
            Return If(_copyListCommand, ProcessService.AssignCommand(_copyListCommand, New RelayCommand(Sub(parameter) CopyList())))
        End Get
    End Property
    ''' <summary>
    ''' Stores a reference to this editor's collection rather than a snapshot, so changes made to it
    ''' before pasting are visible at paste time.
    ''' </summary>
    Private Sub CopyList()
        CopiedNamingSchemes = NamingSchemes
    End Sub
    Private _pasteListCommand As RelayCommand
    Public ReadOnly Property PasteListCommand As RelayCommand
        Get
            Return If(_pasteListCommand, ProcessService.AssignCommand(_pasteListCommand, New RelayCommand(Sub(parameter) PasteList())))
        End Get
    End Property
    Private Sub PasteList()
        Dim _vaultService = VaultService.Instance
        ' ToList takes a snapshot first, so pasting into the very collection that was copied does
        ' not alter the sequence being enumerated: copying two schemes and pasting into the same
        ' editor yields four entries. Each added entry is the result of Clone rather than the
        ' copied instance.
        For Each _scheme In CopiedNamingSchemes.ToList()
            NamingSchemes.Add(_scheme.Clone())
        Next
    End Sub
End Class
End Namespace
