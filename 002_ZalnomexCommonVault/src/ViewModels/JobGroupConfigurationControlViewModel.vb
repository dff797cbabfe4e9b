Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits job groups; the jobs of the selected group are handed to the job control.
	''' </summary>
	Public Class JobGroupConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' Gives access to the job control, which shows the selected group's jobs.
		''' </summary>
		Public Property MainControl As JobGroupConfigurationControl

		Public Property JobGroups As New ObservableCollection(Of JobGroup)

		''' <summary>
		''' The multi-selection used for removing; SelectedJobGroup is the single group whose jobs
		''' are shown.
		''' </summary>
		Public Property SelectedJobGroups As IEnumerable(Of JobGroup) = Enumerable.Empty(Of JobGroup)()

		Private _selectedJobGroup As JobGroup
		Public Property SelectedJobGroup As JobGroup
			Get
				Return _selectedJobGroup
			End Get
			Set(value As JobGroup)
				_selectedJobGroup = value
				' Hands over the group's own Jobs list, so edits in the job control change the
				' group directly; Nothing makes the job control fall back to an empty list.
				MainControl.JobConfigurationControl.ViewModel.Jobs = value?.Jobs
			End Set
		End Property

		Public Sub New(mainControl As JobGroupConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _addJobGroupCommand As RelayCommand
		Public ReadOnly Property AddJobGroupCommand As RelayCommand
			Get
				Return If(_addJobGroupCommand, ProcessService.AssignCommand(_addJobGroupCommand, New RelayCommand(AddressOf AddJobGroup)))
			End Get
		End Property

		''' <summary>
		''' The entered text is the group's key and display name.
		''' </summary>
		Private Sub AddJobGroup()
			Dim answer = DialogService.GetStringFromUser("Enter key", Nothing)
			' Only OK adds a group; the key is not checked against existing groups.
			If answer.result <> DialogResult.OK Then Return

			JobGroups.Add(New JobGroup() With {.Key = answer.input, .DisplayName = answer.input})
			' The new group is last and becomes current, so the job control shows its jobs.
			SelectedJobGroup = JobGroups.Last()
		End Sub

		Private _removeJobGroupCommand As RelayCommand
		Public ReadOnly Property RemoveJobGroupCommand As RelayCommand
			Get
				Return If(_removeJobGroupCommand, ProcessService.AssignCommand(_removeJobGroupCommand, New RelayCommand(AddressOf RemoveJobGroup)))
			End Get
		End Property

		Private Sub RemoveJobGroup()
			' A snapshot of the selection is taken first, then each selected group is removed;
			' afterwards the first remaining group, or Nothing, is shown.
			SelectedJobGroups.ToList().ForEach(Sub(x) JobGroups.Remove(x))
			SelectedJobGroup = JobGroups.FirstOrDefault()
		End Sub

	End Class
End Namespace
