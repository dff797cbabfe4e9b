Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' Edits what every lifecycle change action shares. The action's own collections go to the
	''' nested controls, which edit them in place.
	''' </summary>
	Public Class LifeCycleChangeActionBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As LifeCycleChangeActionBaseConfigurationControl

		Private Property _configuration As LifeCycleChangeActionBase

		Public Property Configuration As LifeCycleChangeActionBase
			Get
				Return _configuration
			End Get
			Set(value As LifeCycleChangeActionBase)
				If Equals(_configuration, value) Then Return
				_configuration = value
				' Nothing leaves the nested controls with what they showed last.
				If _configuration Is Nothing Then Return

				MainControl.EntityListView.ItemsSource = _configuration.RestrictionToStates
				MainControl.EntityListView.DisplayMemberPath = NameOf(RestrictionToState.DisplayName)

				MainControl.RestrictionConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.RestrictionConditionLists
				MainControl.RestrictionConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				MainControl.PreConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.PreConditionLists
				MainControl.PreConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				MainControl.PostConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.PostConditionLists
				MainControl.PostConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True

				MainControl.SetPropertiesConfigurationControl.ViewModel.SetProperties = _configuration.SetProperties
				MainControl.CopyPropertiesConfigurationControl.ViewModel.CopyProperties = _configuration.CopyProperties
				MainControl.JobConfigurationControl.ViewModel.Jobs = _configuration.Jobs
			End Set
		End Property

		Public Sub New(mainControl As LifeCycleChangeActionBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
