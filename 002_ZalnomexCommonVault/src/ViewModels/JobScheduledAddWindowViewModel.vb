Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
	''' <summary>
	''' Holds the window so the view model can reach it.
	''' </summary>
	Public Class JobScheduledAddWindowViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainWindow As JobScheduledAddWindow

		Public Sub New(mainWindow As JobScheduledAddWindow)
			Me.MainWindow = mainWindow
		End Sub

	End Class
End Namespace
