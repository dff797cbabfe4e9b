Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the settings of a file uses filter.
	''' </summary>
	Public Class UsesFilterFileConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As UsesFilterFileConfigurationControl

		Public Property Configuration As UsesFilterFile

		Public Sub New(mainControl As UsesFilterFileConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
