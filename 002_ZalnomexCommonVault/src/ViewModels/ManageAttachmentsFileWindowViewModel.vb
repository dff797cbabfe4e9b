' Window view model that exposes a close command and disposes the hosted control's main Vault
' browser when the window closes.
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
Public Class ManageAttachmentsFileWindowViewModel : Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property MainWindow As ManageAttachmentsFileWindow

	Public Sub New(mainWindow As ManageAttachmentsFileWindow)
		Me.MainWindow = mainWindow

		' Closing fires for every way the window closes, including CloseCommand, so the browser is
		' disposed on each path.
		AddHandler Me.MainWindow.Closing, Sub ()
			Me.MainWindow.ManageAttachmentsFileControl.ViewModel.VaultBrowser.Dispose()
		End Sub
	End Sub

	Private _closeCommand As RelayCommand
	Public ReadOnly Property CloseCommand As RelayCommand
		Get
			Return AssignCommand(_closeCommand, New RelayCommand(AddressOf Close))
		End Get
	End Property

	Public Sub Close()
		MainWindow.Close()
	End Sub

End Class
End Namespace
