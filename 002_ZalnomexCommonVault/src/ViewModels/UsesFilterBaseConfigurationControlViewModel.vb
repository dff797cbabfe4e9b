Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' Edits what every uses filter shares. Its condition lists go to the nested condition list
	''' control, which edits them in place.
	''' </summary>
	Public Class UsesFilterBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As UsesFilterBaseConfigurationControl

		Private Property _configuration As UsesFilterBase

		Public Property Configuration As UsesFilterBase
			Get
				Return _configuration
			End Get
			Set(value As UsesFilterBase)
				If Equals(_configuration, value) Then Return
				_configuration = value
				' Nothing leaves the condition list control with the lists it showed last.
				If _configuration IsNot Nothing Then
					MainControl.ConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.ConditionLists
					MainControl.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				End If
			End Set
		End Property

		Public Sub New(mainControl As UsesFilterBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
