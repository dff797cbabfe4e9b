Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the settings of a folder uses filter.
	''' </summary>
	Public Class UsesFilterFolderConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As UsesFilterFolderConfigurationControl

		Public Property Configuration As UsesFilterFolder

		Public Sub New(mainControl As UsesFilterFolderConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
