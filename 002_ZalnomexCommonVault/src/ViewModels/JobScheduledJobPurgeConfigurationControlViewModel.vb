Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a scheduled purge: shows the controls of its <see cref="JobPurging"/>.
	''' </summary>
	Public Class JobScheduledJobPurgeConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobScheduledJobPurgeConfigurationControl

		Public Property JobPurgingControls As New ObservableCollection(Of Object)

		Private _configuration As JobScheduledJobPurge
		Public Property Configuration As JobScheduledJobPurge
			Get
				Return _configuration
			End Get
			Set(value As JobScheduledJobPurge)
				_configuration = value
				' Clearing comes before the Nothing check, so assigning Nothing leaves the list
				' empty. The collection object itself is kept, so a view bound to it sees the
				' change. With no equality check, assigning the same configuration again rebuilds
				' every control.
				JobPurgingControls.Clear()
				If value Is Nothing Then Return
				' The controls are built for the configuration's JobPurging, not for the scheduled
				' purge itself, and are added one by one into the existing collection.
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value.JobPurging)
					JobPurgingControls.Add(control)
				Next
			End Set
		End Property

		Public Sub New(mainControl As JobScheduledJobPurgeConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
