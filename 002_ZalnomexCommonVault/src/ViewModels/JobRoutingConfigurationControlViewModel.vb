Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the routers of one <see cref="JobRouting"/> and shows the controls of the selected one.
	''' </summary>
	Public Class JobRoutingConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private _configuration As JobRouting
		Public Property Configuration As JobRouting
			Get
				Return _configuration
			End Get
			Set(value As JobRouting)
				_configuration = value
				' The first entry that is a JobRouter becomes selected, and OfType skips anything
				' else. A Nothing configuration or an empty router list clears both the selection
				' and the controls.
				SelectedJobRouter = value?.JobRouters.OfType(Of JobRouter)().FirstOrDefault()
			End Set
		End Property

		''' <summary>
		''' This one collection instance is cleared and refilled on each selection change and never
		''' replaced.
		''' </summary>
		Public Property JobRouterControls As New ObservableCollection(Of Object)

		Private _selectedJobRouter As JobRouter
		Public Property SelectedJobRouter As JobRouter
			Get
				Return _selectedJobRouter
			End Get
			Set(value As JobRouter)
				_selectedJobRouter = value
				' Cleared before the Nothing check, so deselecting empties the panel and
				' reselecting the same router rebuilds its controls.
				JobRouterControls.Clear()
				If value Is Nothing Then Return
				' ConfigurationService builds the controls for the selected router.
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					JobRouterControls.Add(control)
				Next
			End Set
		End Property

		Private _addJobRouterCommand As RelayCommand
		Public ReadOnly Property AddJobRouterCommand As RelayCommand
			Get
				' Lazily created like the other commands: the cached field is returned once set,
				' otherwise the result of AssignCommand for a new command bound to AddJobRouter.
				Return If(_addJobRouterCommand, ProcessService.AssignCommand(_addJobRouterCommand, New RelayCommand(AddressOf AddJobRouter)))
			End Get
		End Property

		Private Sub AddJobRouter()
			If Configuration Is Nothing Then Return

			' The new router is appended and selected immediately, so its editing controls show at
			' once.
			Dim router As New JobRouter()
			Configuration.JobRouters.Add(router)
			SelectedJobRouter = router
		End Sub

		Private _removeJobRouterCommand As RelayCommand
		Public ReadOnly Property RemoveJobRouterCommand As RelayCommand
			Get
				Return If(_removeJobRouterCommand, ProcessService.AssignCommand(_removeJobRouterCommand, New RelayCommand(AddressOf RemoveJobRouter)))
			End Get
		End Property

		Private Sub RemoveJobRouter()
			' Both a configuration and a selection are needed before anything is removed.
			If Configuration Is Nothing OrElse SelectedJobRouter Is Nothing Then Return

			Configuration.JobRouters.Remove(SelectedJobRouter)
			' The selection falls back to the first remaining router. Removing the third of three
			' selects the first; removing the only router leaves Nothing and no controls.
			SelectedJobRouter = Configuration.JobRouters.OfType(Of JobRouter)().FirstOrDefault()
		End Sub

	End Class
End Namespace
