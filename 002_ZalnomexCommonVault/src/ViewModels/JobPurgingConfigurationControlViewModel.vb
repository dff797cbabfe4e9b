Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the purgers of one <see cref="JobPurging"/> and shows the controls of the selected one.
	''' </summary>
	Public Class JobPurgingConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private _configuration As JobPurging
		Public Property Configuration As JobPurging
			Get
				Return _configuration
			End Get
			Set(value As JobPurging)
				_configuration = value
				' Selects the first entry that is a JobPurger; OfType skips Nothing and entries of
				' other types. A Nothing configuration, or one with no purgers, clears the
				' selection and the control list.
				SelectedJobPurger = value?.JobPurgers.OfType(Of JobPurger)().FirstOrDefault()
			End Set
		End Property

		''' <summary>
		''' Created once and only cleared and refilled afterwards, so a view bound to it keeps the
		''' same collection instance.
		''' </summary>
		Public Property JobPurgerControls As New ObservableCollection(Of Object)

		Private _selectedJobPurger As JobPurger
		Public Property SelectedJobPurger As JobPurger
			Get
				Return _selectedJobPurger
			End Get
			Set(value As JobPurger)
				_selectedJobPurger = value
				' Clearing first means that selecting Nothing leaves no controls, and reselecting
				' the same purger rebuilds its controls from scratch.
				JobPurgerControls.Clear()
				If value Is Nothing Then Return
				' ConfigurationService builds the editing controls for the selected purger.
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					JobPurgerControls.Add(control)
				Next
			End Set
		End Property

		Private _addJobPurgerCommand As RelayCommand
		Public ReadOnly Property AddJobPurgerCommand As RelayCommand
			Get
				' Returns the cached command once the field is set; otherwise returns what
				' AssignCommand gives for a new command bound to AddJobPurger.
				Return If(_addJobPurgerCommand, ProcessService.AssignCommand(_addJobPurgerCommand, New RelayCommand(AddressOf AddJobPurger)))
			End Get
		End Property

		Private Sub AddJobPurger()
			If Configuration Is Nothing Then Return

			' The new purger goes to the end of the list and is selected at once, so its controls
			' appear straight away for editing.
			Dim purger As New JobPurger()
			Configuration.JobPurgers.Add(purger)
			SelectedJobPurger = purger
		End Sub

		Private _removeJobPurgerCommand As RelayCommand
		Public ReadOnly Property RemoveJobPurgerCommand As RelayCommand
			Get
				Return If(_removeJobPurgerCommand, ProcessService.AssignCommand(_removeJobPurgerCommand, New RelayCommand(AddressOf RemoveJobPurger)))
			End Get
		End Property

		Private Sub RemoveJobPurger()
			' Removing needs both a configuration and a selected purger; otherwise nothing
			' happens.
			If Configuration Is Nothing OrElse SelectedJobPurger Is Nothing Then Return

			Configuration.JobPurgers.Remove(SelectedJobPurger)
			' After removal the first remaining purger is selected. For example, removing the
			' second of three selects the first, and removing the only one leaves Nothing and an
			' empty control list.
			SelectedJobPurger = Configuration.JobPurgers.OfType(Of JobPurger)().FirstOrDefault()
		End Sub

	End Class
End Namespace
