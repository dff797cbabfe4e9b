Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
	''' <summary>
	''' Holds the window so the view model can reach it.
	''' </summary>
	Public Class JobAddWindowViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainWindow As JobAddWindow

		Public Sub New(mainWindow As JobAddWindow)
			Me.MainWindow = mainWindow
		End Sub

	End Class
End Namespace
