Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

	''' <summary>
	''' Edits a list of lifecycle change actions and shows the settings controls of the selected one. The list
	''' is the configuration's own collection, so every change goes straight into it.
	''' </summary>
	Public Class LifeCycleChangeActionConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

		Public Property MainControl As LifeCycleChangeActionConfigurationControl

		Public Property LifeCycleChangeActions As New ObservableCollection(Of Object)

		''' <summary>
		''' Every selected entry; set by the control on each selection change.
		''' </summary>
		Public Property SelectedLifeCycleChangeActions As IEnumerable(Of LifeCycleChangeActionBase) = Enumerable.Empty(Of LifeCycleChangeActionBase)()

		Public Property LifeCycleChangeActionControls As New ObservableCollection(Of Object)

		Private Property _selectedLifeCycleChangeAction As LifeCycleChangeActionBase

		Public Property SelectedLifeCycleChangeAction As LifeCycleChangeActionBase
			Get
				Return _selectedLifeCycleChangeAction
			End Get
			Set(value As LifeCycleChangeActionBase)
				If Equals(_selectedLifeCycleChangeAction, value) Then Return
				_selectedLifeCycleChangeAction = value
				' The controls are rebuilt for the entry just selected; Nothing leaves none.
				LifeCycleChangeActionControls.Clear()
				If _selectedLifeCycleChangeAction IsNot Nothing Then
					For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedLifeCycleChangeAction)
						LifeCycleChangeActionControls.Add(control)
					Next
				End If
			End Set
		End Property

#End Region

		Public Sub New(mainControl As LifeCycleChangeActionConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region "Commands"

		Private _addLifeCycleChangeActionCommand As RelayCommand

		Public ReadOnly Property AddLifeCycleChangeActionCommand As RelayCommand
			Get
				Return If(_addLifeCycleChangeActionCommand, ProcessService.AssignCommand(_addLifeCycleChangeActionCommand, New RelayCommand(AddressOf AddLifeCycleChangeAction)))
			End Get
		End Property

		''' <summary>
		''' The kind is picked in the add window; only OK appends the new entry and selects it.
		''' </summary>
		Private Sub AddLifeCycleChangeAction()
			Dim addWindow As New LifeCycleChangeActionAddWindow
			addWindow.ShowDialog()
			If addWindow.ViewModel.DialogResult <> DialogResult.OK OrElse addWindow.ViewModel.SelectedLifeCycleChangeAction Is Nothing Then Return
			LifeCycleChangeActions.Add(addWindow.ViewModel.SelectedLifeCycleChangeAction)
			SelectedLifeCycleChangeAction = addWindow.ViewModel.SelectedLifeCycleChangeAction
		End Sub

		Private _removeLifeCycleChangeActionCommand As RelayCommand

		Public ReadOnly Property RemoveLifeCycleChangeActionCommand As RelayCommand
			Get
				Return If(_removeLifeCycleChangeActionCommand, ProcessService.AssignCommand(_removeLifeCycleChangeActionCommand, New RelayCommand(AddressOf RemoveLifeCycleChangeAction)))
			End Get
		End Property

		''' <summary>
		''' Removes every selected entry; ToList takes a snapshot before the list changes.
		''' </summary>
		Private Sub RemoveLifeCycleChangeAction()
			SelectedLifeCycleChangeActions.ToList().ForEach(Sub(x) LifeCycleChangeActions.Remove(x))
			SelectedLifeCycleChangeAction = LifeCycleChangeActions.OfType(Of LifeCycleChangeActionBase).FirstOrDefault()
		End Sub

		Private _moveLifeCycleChangeActionUpCommand As RelayCommand

		Public ReadOnly Property MoveLifeCycleChangeActionUpCommand As RelayCommand
			Get
				Return If(_moveLifeCycleChangeActionUpCommand, ProcessService.AssignCommand(_moveLifeCycleChangeActionUpCommand, New RelayCommand(AddressOf MoveLifeCycleChangeActionUp)))
			End Get
		End Property

		Private Sub MoveLifeCycleChangeActionUp()
			If SelectedLifeCycleChangeAction Is Nothing Then Return
			CollectionService.MoveUp(Of Object)(SelectedLifeCycleChangeAction, LifeCycleChangeActions)
		End Sub

		Private _moveLifeCycleChangeActionDownCommand As RelayCommand

		Public ReadOnly Property MoveLifeCycleChangeActionDownCommand As RelayCommand
			Get
				Return If(_moveLifeCycleChangeActionDownCommand, ProcessService.AssignCommand(_moveLifeCycleChangeActionDownCommand, New RelayCommand(AddressOf MoveLifeCycleChangeActionDown)))
			End Get
		End Property

		Private Sub MoveLifeCycleChangeActionDown()
			If SelectedLifeCycleChangeAction Is Nothing Then Return
			CollectionService.MoveDown(Of Object)(SelectedLifeCycleChangeAction, LifeCycleChangeActions)
		End Sub

#End Region

	End Class

End Namespace
