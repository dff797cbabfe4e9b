Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Offers fresh scheduled jobs of every kind to pick one.
	''' </summary>
	Public Class JobScheduledAddControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobScheduledAddControl

		''' <summary>
		''' Filled once from GetNewJobsScheduledList when the view model is built, before the
		''' constructor body runs.
		''' </summary>
		Public Property JobsScheduled As New ObservableCollection(Of JobScheduledBase)(Services.ConfigurationService.GetNewJobsScheduledList())

		''' <summary>
		''' Read by the scheduled job configuration view model after the add window closes; while it
		''' is Nothing, that view model adds no job.
		''' </summary>
		Public Property SelectedJobScheduled As JobScheduledBase

		''' <summary>
		''' Stores the owning control as given.
		''' </summary>
		Public Sub New(mainControl As JobScheduledAddControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
