Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
	''' <summary>
	''' Edits the scheduled jobs kept in the vault: adds the kind picked in the add window,
	''' deletes (on the server too), saves, and shows the controls of the selected job.
	''' </summary>
	Public Class JobScheduledConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As JobScheduledConfigurationControl

		''' <summary>
		''' The stored list; read from the vault on first use.
		''' </summary>
		Public ReadOnly Property JobsScheduled As ObservableCollection(Of Object)
			Get
				Return Services.ConfigurationService.JobsScheduled
			End Get
		End Property

		Public Property JobScheduledControls As New ObservableCollection(Of Object)

		Private _selectedJobScheduled As JobScheduledBase
		Public Property SelectedJobScheduled As JobScheduledBase
			Get
				Return _selectedJobScheduled
			End Get
			Set(value As JobScheduledBase)
				_selectedJobScheduled = value
				JobScheduledControls.Clear()
				If value Is Nothing Then Return
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					JobScheduledControls.Add(control)
				Next
			End Set
		End Property
#End Region

#Region "Constructor"
		Public Sub New(mainControl As JobScheduledConfigurationControl)
			Me.MainControl = mainControl
		End Sub
#End Region

#Region "Commands"
		Private _addJobScheduledCommand As RelayCommand
		Public ReadOnly Property AddJobScheduledCommand As RelayCommand
			Get
				Return If(_addJobScheduledCommand, ProcessService.AssignCommand(_addJobScheduledCommand, New RelayCommand(AddressOf AddJobScheduled)))
			End Get
		End Property

		''' <summary>
		''' Adds the job picked in the add window when the window is closed.
		''' </summary>
		Private Sub AddJobScheduled()
			Dim addWindow As New JobScheduledAddWindow()
			addWindow.ShowDialog()
			Dim job = addWindow.JobScheduledAddControl.ViewModel.SelectedJobScheduled
			If job Is Nothing Then Return

			JobsScheduled.Add(job)
			SelectedJobScheduled = job
		End Sub

		Private _deleteJobScheduledCommand As RelayCommand
		Public ReadOnly Property DeleteJobScheduledCommand As RelayCommand
			Get
				Return If(_deleteJobScheduledCommand, ProcessService.AssignCommand(_deleteJobScheduledCommand, New RelayCommand(AddressOf DeleteJobScheduled)))
			End Get
		End Property

		''' <summary>
		''' Removes the job from the server and from the stored list.
		''' </summary>
		Private Sub DeleteJobScheduled()
			If SelectedJobScheduled Is Nothing Then Return

			Services.ConfigurationService.DeleteScheduledJob(SelectedJobScheduled)
			SelectedJobScheduled = JobsScheduled.OfType(Of JobScheduledBase)().FirstOrDefault()
		End Sub

		Private _saveJobsScheduledCommand As RelayCommand
		Public ReadOnly Property SaveJobsScheduledCommand As RelayCommand
			Get
				Return If(_saveJobsScheduledCommand, ProcessService.AssignCommand(_saveJobsScheduledCommand, New RelayCommand(Sub() Services.ConfigurationService.SaveScheduledJobs())))
			End Get
		End Property
#End Region

	End Class
End Namespace
