' Serves as a view model for a job group configuration window, keeping a reference back to the
' window instance passed to its constructor.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

Public Class JobGroupConfigurationWindowViewModel
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Sub New(ByVal mainWindow As JobGroupConfigurationWindow)
		Me.MainWindow = mainWindow
	End Sub

    ''' <summary>
    ''' Auto-property, so reassigning it raises no PropertyChanged notification.
    ''' </summary>
    Public Property MainWindow As JobGroupConfigurationWindow

End Class
End Namespace
