Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' OK is taken only with a configuration chosen in the import control.
    ''' </summary>
    Public Class iToolsConfigurationImportWindowViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Declared for the interface; nothing in this class raises it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainWindow As iToolsConfigurationImportWindow

        ''' <summary>
        ''' Stays Cancel unless OK is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel

        ''' <summary>
        ''' MainWindow must be set before either command runs, since both handlers close it and OK
        ''' reads its import control.
        ''' </summary>
        Public Sub New(mainWindow As iToolsConfigurationImportWindow)
            Me.MainWindow = mainWindow
        End Sub

        Private _okCommand As RelayCommand
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                ' The command is built on the first read and kept in _okCommand, so every later
                ' read returns that same instance.
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            ' With no configuration chosen, OK does nothing: the window stays open and
            ' DialogResult stays Cancel.
            If MainWindow.iToolsConfigurationImportControl.ViewModel.SelectedConfiguration Is Nothing Then Return
            ' Set before Close so a caller reading DialogResult after the window shuts sees OK.
            DialogResult = DialogResult.OK
            MainWindow.Close()
        End Sub

        Private _cancelCommand As RelayCommand
        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, ProcessService.AssignCommand(_cancelCommand, New RelayCommand(AddressOf CancelClick)))
            End Get
        End Property

        ''' <summary>
        ''' Resets to Cancel explicitly, so a Cancel click always ends with Cancel.
        ''' </summary>
        Private Sub CancelClick(x As Object)
            DialogResult = DialogResult.Cancel
            MainWindow.Close()
        End Sub

    End Class
End Namespace
