Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a list of job names (job types a router or purger acts on).
	''' </summary>
	Public Class JobNameConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The control that this view model was constructed with; no member here reads it.
		''' </summary>
		Public Property MainControl As JobNameConfigurationControl

		''' <summary>
		''' The edited list; callers hand in the model's own list.
		''' </summary>
		Public Property JobNames As New ObservableCollection(Of JobNameBase)

		''' <summary>
		''' The names picked in the view; RemoveJobName removes these.
		''' </summary>
		Public Property SelectedJobNames As IEnumerable(Of JobNameBase) = Enumerable.Empty(Of JobNameBase)()

		''' <summary>
		''' Only stores the control; JobNames starts as an empty list until a caller assigns one.
		''' </summary>
		Public Sub New(mainControl As JobNameConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _addJobNameCommand As RelayCommand
		Public ReadOnly Property AddJobNameCommand As RelayCommand
			Get
				Return If(_addJobNameCommand, ProcessService.AssignCommand(_addJobNameCommand, New RelayCommand(AddressOf AddJobName)))
			End Get
		End Property

		Private Sub AddJobName()
			' If a caller set JobNames to Nothing, no dialog is shown.
			If JobNames Is Nothing Then Return

			Dim answer = DialogService.GetStringFromUser("Enter job name", Nothing)
			' Only OK adds; the text is wrapped in a JobNameBase just as it was entered.
			If answer.result = DialogResult.OK Then JobNames.Add(New JobNameBase(answer.input))
		End Sub

		Private _removeJobNameCommand As RelayCommand
		Public ReadOnly Property RemoveJobNameCommand As RelayCommand
			Get
				Return If(_removeJobNameCommand, ProcessService.AssignCommand(_removeJobNameCommand, New RelayCommand(AddressOf RemoveJobName)))
			End Get
		End Property

		Private Sub RemoveJobName()
			' With no list there is nothing to remove.
			If JobNames Is Nothing Then Return

			' Removes a snapshot of the selected names; unlike the other lists, no new selection
			' is set afterwards.
			SelectedJobNames.ToList().ForEach(Sub(x) JobNames.Remove(x))
		End Sub

	End Class
End Namespace
