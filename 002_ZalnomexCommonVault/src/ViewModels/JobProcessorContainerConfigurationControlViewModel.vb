Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Lists the job processor containers (one per pre-processing job); the selected one is
	''' handed to the job processor control.
	''' </summary>
	Public Class JobProcessorContainerConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobProcessorContainerConfigurationControl

		''' <summary>
		''' Starts as an empty collection, and the setter turns Nothing into a new empty one, so the
		''' getter never returns Nothing.
		''' </summary>
		Private _jobProcessorContainers As New ObservableCollection(Of JobProcessorContainer)
		Public Property JobProcessorContainers As ObservableCollection(Of JobProcessorContainer)
			Get
				Return _jobProcessorContainers
			End Get
			Set(value As ObservableCollection(Of JobProcessorContainer))
				' Replacing the list also resets the selection: the first container becomes
				' selected, or Nothing when the new list is empty.
				_jobProcessorContainers = If(value, New ObservableCollection(Of JobProcessorContainer))
				SelectedJobProcessorContainer = _jobProcessorContainers.FirstOrDefault()
			End Set
		End Property

		''' <summary>
		''' Starts as an empty sequence rather than Nothing, so enumerating it before the view
		''' assigns a multi-selection yields no items.
		''' </summary>
		Public Property SelectedJobProcessorContainers As IEnumerable(Of JobProcessorContainer) = Enumerable.Empty(Of JobProcessorContainer)()

		Private _selectedJobProcessorContainer As JobProcessorContainer
		Public Property SelectedJobProcessorContainer As JobProcessorContainer
			Get
				Return _selectedJobProcessorContainer
			End Get
			Set(value As JobProcessorContainer)
				_selectedJobProcessorContainer = value
				' Every selection is passed on to the job processor control's view model, so that
				' control edits the container chosen here. MainControl and its child control must
				' exist before the first assignment, including the one the JobProcessorContainers
				' setter makes.
				MainControl.JobProcessorConfigurationControl.ViewModel.SelectedJobProcessorContainer = value
			End Set
		End Property

		''' <summary>
		''' Stores the owning control; the selection setter reaches the child control through it.
		''' </summary>
		Public Sub New(mainControl As JobProcessorContainerConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
