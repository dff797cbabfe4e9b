Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits one <see cref="JobRouter"/>; its job names go to the job name control.
	''' </summary>
	Public Class JobRouterConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobRouterConfigurationControl

		Private _configuration As JobRouter
		Public Property Configuration As JobRouter
			Get
				Return _configuration
			End Get
			Set(value As JobRouter)
				_configuration = value
				' A non-null router's job names go to the job name control. Nothing is stored
				' without clearing that control, which keeps the last router's names.
				If value IsNot Nothing Then MainControl.JobNameConfigurationControl.ViewModel.JobNames = value.JobNames
			End Set
		End Property

		''' <summary>
		''' Stores the owning control; the Configuration setter reaches the job name control through
		''' it.
		''' </summary>
		Public Sub New(mainControl As JobRouterConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
