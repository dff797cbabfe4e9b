Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
	''' <summary>
	''' Holds the window so the view model can reach it.
	''' </summary>
	Public Class JobParameterAddWindowViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainWindow As JobParameterAddWindow

		Public Sub New(mainWindow As JobParameterAddWindow)
			Me.MainWindow = mainWindow
		End Sub

	End Class
End Namespace
