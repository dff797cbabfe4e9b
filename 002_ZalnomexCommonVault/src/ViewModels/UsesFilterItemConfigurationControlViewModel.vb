Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the settings of a item uses filter.
	''' </summary>
	Public Class UsesFilterItemConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As UsesFilterItemConfigurationControl

		Public Property Configuration As UsesFilterItem

		Public Sub New(mainControl As UsesFilterItemConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
