' Declares a view model with no properties or state, implementing INotifyPropertyChanged so data
' bindings can subscribe to its PropertyChanged event.
Imports System.ComponentModel

Namespace ViewModels

    Public Class iToolsManageJobsConfigurationWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()

        End Sub

    End Class

End Namespace
