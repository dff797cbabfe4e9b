Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a scheduled routing: shows the controls of its <see cref="JobRouting"/>.
	''' </summary>
	Public Class JobScheduledJobRouteConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobScheduledJobRouteConfigurationControl

		Public Property JobRoutingControls As New ObservableCollection(Of Object)

		Private _configuration As JobScheduledJobRoute
		Public Property Configuration As JobScheduledJobRoute
			Get
				Return _configuration
			End Get
			Set(value As JobScheduledJobRoute)
				_configuration = value
				' Clearing comes before the Nothing check, so assigning Nothing leaves the list
				' empty. The collection object itself is kept, so a view bound to it sees the
				' change. With no equality check, assigning the same configuration again rebuilds
				' every control.
				JobRoutingControls.Clear()
				If value Is Nothing Then Return
				' The controls are built for the configuration's JobRouting, not for the scheduled
				' routing itself, and are added one by one into the existing collection.
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value.JobRouting)
					JobRoutingControls.Add(control)
				Next
			End Set
		End Property

		Public Sub New(mainControl As JobScheduledJobRouteConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
