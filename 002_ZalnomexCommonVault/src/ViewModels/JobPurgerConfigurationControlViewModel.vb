Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits one <see cref="JobPurger"/>; its job names go to the job name control.
	''' </summary>
	Public Class JobPurgerConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobPurgerConfigurationControl

		Private _configuration As JobPurger
		Public Property Configuration As JobPurger
			Get
				Return _configuration
			End Get
			Set(value As JobPurger)
				_configuration = value
				' The job names of a non-null purger are passed to the job name control. Nothing
				' is stored without touching that control, which keeps the previous purger's
				' names.
				If value IsNot Nothing Then MainControl.JobNameConfigurationControl.ViewModel.JobNames = value.JobNames
			End Set
		End Property

		''' <summary>
		''' Stores the owning control; the Configuration setter reaches the job name control through
		''' it.
		''' </summary>
		Public Sub New(mainControl As JobPurgerConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
