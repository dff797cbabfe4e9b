Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' View model for the control of a quick new folder. A folder entry has no settings beyond
	''' those of every quick new entry.
	''' </summary>
	Public Class QuickNewFolderConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As QuickNewFolderConfigurationControl

		Public Property Configuration As QuickNewFolder

		Public Sub New(mainControl As QuickNewFolderConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
