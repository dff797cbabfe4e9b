' Backs an editor for a list of data card columns. DataCardColumns holds the columns, and choosing
' one through SelectedDataCardColumn refills DataCardColumnControls with the configuration
' controls that ConfigurationService builds for it. Commands add a named group box column, remove
' the columns in SelectedDataCardColumns, reorder the selected column and open a list binder
' dialog on its bindings. Adding and removing both end by resetting SelectedDataCardColumn, so the
' control list follows each change. Each command is created on the first read of its property.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Views.Windows
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services

Namespace ViewModels
    Public Class DataCardColumnConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Starts empty, so running the remove command before any multi-selection is set removes
        ''' nothing.
        ''' </summary>
        Public Property SelectedDataCardColumns As IEnumerable(Of DataCardColumnBase) = Enumerable.Empty(Of DataCardColumnBase)()
        Public Property DataCardColumnControls As New ObservableCollection(Of Object)
        Public Property DataCardColumns As New ObservableCollection(Of Object)

        Private Property _selectedDataCardColumn As DataCardColumnBase
        Public Property SelectedDataCardColumn As DataCardColumnBase
            Get
                Return _selectedDataCardColumn
            End Get
            Set
                ' Assigning the column that is already selected returns here, so its controls are
                ' not torn down and rebuilt.
                If Equals(SelectedDataCardColumn, Value) Then Return
                _selectedDataCardColumn = Value
                ' The old column's controls are dropped first; when the value is Nothing the list
                ' stays empty.
                DataCardColumnControls.Clear()
                If _selectedDataCardColumn IsNot Nothing Then
                    For Each c In Zalnomex.Extension.iTools.Services.ConfigurationService.ToCommoniToolsConfigurationControls(_selectedDataCardColumn)
                        DataCardColumnControls.Add(c)
                    Next
                End If
            End Set
        End Property

        Private _addDataCardColumnCommand As RelayCommand
        Public ReadOnly Property AddDataCardColumnCommand As RelayCommand
            Get
                ' Returns the cached command when the field is set; otherwise
                ' ProcessService.AssignCommand is given the field and a new command bound to
                ' AddDataCardColumn.
                Return If(_addDataCardColumnCommand,
                          ProcessService.AssignCommand(_addDataCardColumnCommand, New RelayCommand(AddressOf AddDataCardColumn)))
            End Get
        End Property

        Private Sub AddDataCardColumn()
            ' Item1 carries the dialog result and Item2 the entered text, which becomes the new
            ' column's name.
            Dim r = DialogService.GetStringFromUser("Enter name", Nothing)
            If r.Item1 = Zalnomex.Common.Enums.DialogResult.OK Then
                DataCardColumns.Add(New DataCardColumnGroupBox(r.Item2))
                ' Selecting the new column also fills DataCardColumnControls with its controls.
                SelectedDataCardColumn = DataCardColumns.Last
            End If
        End Sub

        Private _removeDataCardColumnCommand As RelayCommand
        Public ReadOnly Property RemoveDataCardColumnCommand As RelayCommand
            Get
                Return If(_removeDataCardColumnCommand,
                          ProcessService.AssignCommand(_removeDataCardColumnCommand, New RelayCommand(AddressOf RemoveDataCardColumn)))
            End Get
        End Property

        Private Sub RemoveDataCardColumn()
            ' ToList copies the selection first, so the removals run over a fixed list rather than
            ' the live sequence.
            SelectedDataCardColumns.ToList.ForEach(Sub(x) DataCardColumns.Remove(x))
            ' Moves the selection to the first remaining column, or to Nothing when the list is
            ' now empty, which leaves the control list empty.
            SelectedDataCardColumn = DataCardColumns.FirstOrDefault
        End Sub

        Private _moveDataCardColumnUpCommand As RelayCommand
        Public ReadOnly Property MoveDataCardColumnUpCommand As RelayCommand
            Get
                Return If(_moveDataCardColumnUpCommand,
                          ProcessService.AssignCommand(_moveDataCardColumnUpCommand, New RelayCommand(AddressOf MoveDataCardColumnUp)))
            End Get
        End Property

        Private Sub MoveDataCardColumnUp()
            ' Passes the selected column as it is, including Nothing; this method does no check of
            ' its own.
            CollectionService.MoveUp(Of Object)(SelectedDataCardColumn, DataCardColumns)
        End Sub

        Private _moveDataCardColumnDownCommand As RelayCommand
        Public ReadOnly Property MoveDataCardColumnDownCommand As RelayCommand
            Get
                Return If(_moveDataCardColumnDownCommand,
                          ProcessService.AssignCommand(_moveDataCardColumnDownCommand, New RelayCommand(AddressOf MoveDataCardColumnDown)))
            End Get
        End Property

        Private Sub MoveDataCardColumnDown()
            CollectionService.MoveDown(Of Object)(SelectedDataCardColumn, DataCardColumns)
        End Sub

        Private _listBindingsCommand As RelayCommand
        Public ReadOnly Property ListBindingsCommand As RelayCommand
            Get
                Return If(_listBindingsCommand,
                          ProcessService.AssignCommand(_listBindingsCommand, New RelayCommand(AddressOf ListBindings)))
            End Get
        End Property

        Private Sub ListBindings()
            ' Without a selected column there are no bindings to show, so the window is not
            ' opened.
            If SelectedDataCardColumn Is Nothing Then Return
            With New ListBinderConfigurationWindow
                ' The save and cancel buttons are hidden, and the result of ShowDialog is not
                ' read, so nothing is written back here after the window closes.
                .ListBinderConfigurationControl.ViewModel.SaveAndCloseButtonVisible = False
                .ListBinderConfigurationControl.ViewModel.SaveButtonVisible = False
                .ListBinderConfigurationControl.ViewModel.CancelButtonVisible = False
                .ListBinderConfigurationControl.ViewModel.ListBindings = SelectedDataCardColumn.ListBindings
                .ShowDialog()
            End With
        End Sub
    End Class
End Namespace
