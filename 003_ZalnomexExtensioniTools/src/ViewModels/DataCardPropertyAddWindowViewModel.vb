Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' Picks what to add to a data card column: one property definition, or else a category whose
    ''' user-defined properties are all added.
    ''' </summary>
    Public Class DataCardPropertyAddWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainWindow As DataCardPropertyAddWindow

        ''' <summary>
        ''' Stays Cancel unless OK is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel

        ''' <summary>
        ''' Offers every property definition and the file categories.
        ''' </summary>
        Public Sub New(mainWindow As DataCardPropertyAddWindow)
            Me.MainWindow = mainWindow
            Me.MainWindow.PropertyDefintionCombobox.ViewModel.LoadAllDefinitions()
            Me.MainWindow.CategoryCombobox.ViewModel.LoadCategories("FILE")
        End Sub

        Private _okCommand As RelayCommand
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            DialogResult = DialogResult.OK
            MainWindow.Close()
        End Sub

        Private _cancelCommand As RelayCommand
        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, ProcessService.AssignCommand(_cancelCommand, New RelayCommand(AddressOf CancelClick)))
            End Get
        End Property

        Private Sub CancelClick(x As Object)
            DialogResult = DialogResult.Cancel
            MainWindow.Close()
        End Sub

    End Class
End Namespace
