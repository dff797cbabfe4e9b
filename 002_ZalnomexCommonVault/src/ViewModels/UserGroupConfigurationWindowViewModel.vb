' Keeps the UserGroupConfigurationWindow passed to its constructor so other code can reach that
' window through MainWindow.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

    Public Class UserGroupConfigurationWindowViewModel
        Implements INotifyPropertyChanged

        Public Property MainWindow As UserGroupConfigurationWindow

        Public Sub New(window As UserGroupConfigurationWindow)
            MainWindow = window
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

End Namespace
