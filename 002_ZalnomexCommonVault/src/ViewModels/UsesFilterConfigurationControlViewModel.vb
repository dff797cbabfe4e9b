' Backs a control that edits a list of uses filters shown as tabs, one of which is selected at a
' time. Setting SelectedUsesFilter rebuilds UsesFilterControls from that filter, so every command
' that changes the selection also refreshes the editing controls. The add, remove and move
' commands all work on the shared UsesFilters collection and the current selection. Each command
' is built on first access to its property and cached in a private field.
Imports System.ComponentModel

Namespace ViewModels
Public Class UsesFilterConfigurationControlViewModel
    Implements INotifyPropertyChanged

#Region "Implements INotifyPropertyChanged"

    ''' <summary>Occurs when a property value changes.</summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region 'Implements INotifyPropertyChanged

#Region "Constructor"
    Public Sub New(mainControl As Views.Controls.UsesFilterConfigurationControl)
        Me.MainControl = mainControl
    End Sub
#End Region 'Constructor

#Region "Properties"
    Public Property MainControl As Views.Controls.UsesFilterConfigurationControl
    Public Property UsesFilterControls As New ObjectModel.ObservableCollection(Of Object)
    Public Property UsesFilters As New ObjectModel.ObservableCollection(Of Object)
    ''' <summary>
    ''' Starts as an empty sequence rather than Nothing, so RemoveTab can call ToList before any
    ''' multi-selection has been supplied.
    ''' </summary>
    Public Property SelectedUsesFilters As IEnumerable(Of Models.UsesFilterBase) = Enumerable.Empty(Of Models.UsesFilterBase)()
    Private Property _selectedUsesFilter As Models.UsesFilterBase

    Public Property SelectedUsesFilter As Models.UsesFilterBase
        Get
            Return _selectedUsesFilter
        End Get
        Set(value As Models.UsesFilterBase)
            ' Returns early when the same filter is assigned again, so the control list is not
            ' rebuilt needlessly.
            If Equals(_selectedUsesFilter, value) Then Return
            _selectedUsesFilter = value
            ' The old controls are cleared before the new ones are added; assigning Nothing leaves
            ' the collection empty.
            UsesFilterControls.Clear()

            If _selectedUsesFilter IsNot Nothing Then
                For Each item In Services.ConfigurationService.ToCommonConfigurationControls(_selectedUsesFilter)
                    UsesFilterControls.Add(item)
                Next
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Commands"
#Region "Add Tab"
    Private _addTabCommand As Common.Utils.RelayCommand

    Public ReadOnly Property AddTabCommand As Common.Utils.RelayCommand
        Get
            ' The If operator returns the cached command when the field is set; otherwise it
            ' returns what AssignCommand gives for a fresh RelayCommand, whose parameter is
            ' ignored.
            Return If(_addTabCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(_addTabCommand, New Common.Utils.RelayCommand(Sub(param) AddTab())))
        End Get
    End Property

    Private Sub AddTab()
        Dim addWindow As New Views.Windows.UsesFilterAddWindow
        addWindow.ShowDialog()

        ' Only an Ok result adds the chosen filter; any other result leaves the list and selection
        ' unchanged.
        If addWindow.ViewModel.DialogResult = Zalnomex.Common.Enums.DialogResult.Ok Then
            UsesFilters.Add(addWindow.ViewModel.SelectedUsesFilter)
            ' Add appends, so LastOrDefault is the filter just added; selecting it builds its
            ' controls.
            SelectedUsesFilter = UsesFilters.LastOrDefault
        End If
    End Sub
#End Region 'Add Tab

#Region "Remove Tab"
    Private _removeTabCommand As Common.Utils.RelayCommand

    Public ReadOnly Property RemoveTabCommand As Common.Utils.RelayCommand
        Get
            Return If(_removeTabCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(_removeTabCommand, New Common.Utils.RelayCommand(Sub(param) RemoveTab())))
        End Get
    End Property

    Private Sub RemoveTab()
        ' The guard tests the single selection, but removal uses the multi-selection.
        If SelectedUsesFilter IsNot Nothing Then
            ' ToList copies the multi-selection first, so the loop does not walk a sequence whose
            ' source may change as items are removed.
            SelectedUsesFilters.ToList.ForEach(Sub(x) UsesFilters.Remove(x))
            ' Selection falls back to the first remaining filter, or to Nothing when the list is
            ' empty, which clears the controls.
            SelectedUsesFilter = UsesFilters.FirstOrDefault
        End If
    End Sub
#End Region 'Remove Tab

#Region "Move Tab Up"
    Private _moveTabUpCommand As Common.Utils.RelayCommand

    Public ReadOnly Property MoveTabUpCommand As Common.Utils.RelayCommand
        Get
            Return If(_moveTabUpCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(_moveTabUpCommand, New Common.Utils.RelayCommand(Sub(param) MoveTabUp())))
        End Get
    End Property

    Private Sub MoveTabUp()
        ' Passes the selected filter and the list it belongs to; the reordering itself happens in
        ' CollectionService.
        Zalnomex.Common.Services.CollectionService.MoveUp(SelectedUsesFilter, UsesFilters)
    End Sub
#End Region 'Move Tab Up

#Region "Move Tab Down"
    Private _moveTabDownCommand As Common.Utils.RelayCommand

    Public ReadOnly Property MoveTabDownCommand As Common.Utils.RelayCommand
        Get
            Return If(_moveTabDownCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(_moveTabDownCommand, New Common.Utils.RelayCommand(Sub(param) MoveTabDown())))
        End Get
    End Property

    Private Sub MoveTabDown()
        Zalnomex.Common.Services.CollectionService.MoveDown(SelectedUsesFilter, UsesFilters)
    End Sub
#End Region 'Move Tab Down

#End Region 'Commands

End Class
End Namespace
