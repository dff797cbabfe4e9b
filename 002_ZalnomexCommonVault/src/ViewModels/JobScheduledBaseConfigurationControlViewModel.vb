Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the schedule of one <see cref="JobScheduledBase"/>.
	''' </summary>
	Public Class JobScheduledBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The control that owns this view model, given at construction.
		''' </summary>
		Public Property MainControl As JobScheduledBaseConfigurationControl

		''' <summary>
		''' The scheduled job whose schedule is edited. A plain auto-property: assigning it sends no
		''' change notice and passes nothing to MainControl.
		''' </summary>
		Public Property Configuration As JobScheduledBase

		Public Sub New(mainControl As JobScheduledBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
