Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a list of jobs: a job picked in the add control is appended, the selected jobs can be
	''' removed, and the current job's parameters and conditions are shown.
	''' </summary>
	Public Class JobConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As JobConfigurationControl

		''' <summary>
		''' Built without a control; its Jobs is pointed at this list, so a job picked there is
		''' appended here.
		''' </summary>
		Public Property JobAddControlViewModel As New JobAddControlViewModel(Nothing)

		''' <summary>
		''' Reached through MainControl on each read, so MainControl must be set before SelectedJob
		''' is assigned.
		''' </summary>
		Public ReadOnly Property JobParameterControlViewModel As JobParameterControlViewModel
			Get
				Return MainControl.JobParameterControl.ViewModel
			End Get
		End Property

		Public ReadOnly Property ConditionListViewModel As ConditionListConfigurationControlViewModel
			Get
				Return MainControl.ConditionListControl.ViewModel
			End Get
		End Property

		Private _jobs As New ObservableCollection(Of JobBase)
		''' <summary>
		''' The edited list; callers hand in the model's own list.
		''' </summary>
		Public Property Jobs As ObservableCollection(Of JobBase)
			Get
				Return _jobs
			End Get
			Set(value As ObservableCollection(Of JobBase))
				' Nothing is replaced by a new empty list; the add view model is repointed, so
				' picks land in the list now shown.
				_jobs = If(value, New ObservableCollection(Of JobBase))
				JobAddControlViewModel.Jobs = _jobs
				' Selecting the first job fills the parameter view and the condition lists for it.
				SelectedJob = _jobs.FirstOrDefault()
			End Set
		End Property

		Public Property SelectedJobs As IEnumerable(Of JobBase) = Enumerable.Empty(Of JobBase)()

		Private _selectedJob As JobBase
		Public Property SelectedJob As JobBase
			Get
				Return _selectedJob
			End Get
			Set(value As JobBase)
				_selectedJob = value
				JobParameterControlViewModel.SelectedJob = value
				ConditionListViewModel.ConditionLists = If(value?.ConditionLists, New ObservableCollection(Of ConditionList))
				ConditionListViewModel.AddConditionListEnabled = value IsNot Nothing
			End Set
		End Property
#End Region

#Region "Constructor"
		Public Sub New(mainControl As JobConfigurationControl)
			Me.MainControl = mainControl
			' Connects the add view model to the initial empty list; SelectedJob is not set here,
			' so the child views are left as they are.
			JobAddControlViewModel.Jobs = _jobs
		End Sub
#End Region

#Region "Commands"
		Private _removeJobCommand As RelayCommand
		Public ReadOnly Property RemoveJobCommand As RelayCommand
			Get
				Return If(_removeJobCommand, ProcessService.AssignCommand(_removeJobCommand, New RelayCommand(AddressOf RemoveJob)))
			End Get
		End Property

		Private Sub RemoveJob()
			' A snapshot of the selection is taken before removing, so the loop walks a fixed list
			' even if SelectedJobs is derived from Jobs.
			SelectedJobs.ToList().ForEach(Sub(x) Jobs.Remove(x))
			' The first remaining job, or Nothing, becomes the current one and refreshes the child
			' views.
			SelectedJob = Jobs.FirstOrDefault()
		End Sub
#End Region

	End Class
End Namespace
