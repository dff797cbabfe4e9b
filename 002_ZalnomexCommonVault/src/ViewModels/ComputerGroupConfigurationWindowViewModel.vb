' Keeps a reference to its configuration window and reports when that reference is replaced
' through INotifyPropertyChanged, so data bindings can refresh.
Imports System.ComponentModel
Imports Zalnomex.Common.UIs
Namespace ViewModels
    Public Class ComputerGroupConfigurationWindowViewModel

        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _MainWindow As Views.Windows.ComputerGroupConfigurationWindow

        Public Property MainWindow As Views.Windows.ComputerGroupConfigurationWindow
            Get
                Return _MainWindow
            End Get
            Set(value As Views.Windows.ComputerGroupConfigurationWindow)
                ' Assigning the same window again, or Nothing when none is set, leaves the field
                ' alone and raises no event.
                If Object.Equals(_MainWindow, value) Then
                    Return
                End If
                _MainWindow = value
                OnPropertyChanged(New PropertyChangedEventArgs("MainWindow"))
            End Set
        End Property

        Public Sub New(mainWindow As Views.Windows.ComputerGroupConfigurationWindow)
            ' Goes through the setter, but no handler can be attached yet during construction.
            Me.MainWindow = mainWindow
        End Sub

        Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
            ' RaiseEvent does nothing when no handler is attached.
            RaiseEvent PropertyChanged(Me, eventArgs)
        End Sub

    End Class
End Namespace
