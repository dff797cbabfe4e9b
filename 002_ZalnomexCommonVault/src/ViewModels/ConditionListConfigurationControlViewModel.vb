Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a collection of condition lists: adds a copy of the template picked in the add
	''' control, removes the selected lists and shows the conditions of the current one.
	''' </summary>
	Public Class ConditionListConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As ConditionListConfigurationControl

		Private _conditionLists As New ObservableCollection(Of ConditionList)
		''' <summary>
		''' The edited collection; callers hand in the model's own collection, so edits change the
		''' model directly.
		''' </summary>
		Public Property ConditionLists As ObservableCollection(Of ConditionList)
			Get
				Return _conditionLists
			End Get
			Set(value As ObservableCollection(Of ConditionList))
				_conditionLists = value
				SelectedConditionList = _conditionLists?.FirstOrDefault()
			End Set
		End Property

		''' <summary>
		''' Lists can only be added while this is set; removing is always possible.
		''' </summary>
		Public Property AddConditionListEnabled As Boolean

		Public Property SelectedConditionLists As IEnumerable(Of ConditionList) = Enumerable.Empty(Of ConditionList)()

		Private _selectedConditionList As ConditionList
		Public Property SelectedConditionList As ConditionList
			Get
				Return _selectedConditionList
			End Get
			Set(value As ConditionList)
				_selectedConditionList = value
				MainControl.ConditionConfigurationControl.ViewModel.ConditionList = value
			End Set
		End Property
#End Region

#Region "Constructor"
		Public Sub New(mainControl As ConditionListConfigurationControl)
			Me.MainControl = mainControl
		End Sub
#End Region

#Region "Commands"
		Private _addConditionListCommand As RelayCommand
		Public ReadOnly Property AddConditionListCommand As RelayCommand
			Get
				Return If(_addConditionListCommand, ProcessService.AssignCommand(_addConditionListCommand, New RelayCommand(AddressOf AddConditionList)))
			End Get
		End Property

		''' <summary>
		''' Adds a copy of the picked template, so editing it leaves the template untouched.
		''' </summary>
		Private Sub AddConditionList()
			Dim template = MainControl.ConditionListAddControl.ViewModel.SelectedConditionList
			If Not AddConditionListEnabled OrElse template Is Nothing OrElse ConditionLists Is Nothing Then Return

			ConditionLists.Add(DirectCast(template.Clone(), ConditionList))
			SelectedConditionList = ConditionLists.Last()
		End Sub

		Private _removeConditionListCommand As RelayCommand
		Public ReadOnly Property RemoveConditionListCommand As RelayCommand
			Get
				Return If(_removeConditionListCommand, ProcessService.AssignCommand(_removeConditionListCommand, New RelayCommand(AddressOf RemoveConditionList)))
			End Get
		End Property

		Private Sub RemoveConditionList()
			If ConditionLists Is Nothing Then Return

			SelectedConditionLists.ToList().ForEach(Sub(x) ConditionLists.Remove(x))
			SelectedConditionList = ConditionLists.FirstOrDefault()
		End Sub
#End Region

	End Class
End Namespace
