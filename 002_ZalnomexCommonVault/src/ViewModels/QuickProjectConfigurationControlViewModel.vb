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
	''' Edits a list of quick projects and shows the settings controls of the selected one. The list
	''' is the configuration's own collection, so every change goes straight into it.
	''' </summary>
	Public Class QuickProjectConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

		Public Property MainControl As QuickProjectConfigurationControl

		Public Property QuickProjects As New ObservableCollection(Of Object)

		''' <summary>
		''' Every selected entry; set by the control on each selection change.
		''' </summary>
		Public Property SelectedQuickProjects As IEnumerable(Of QuickProjectBase) = Enumerable.Empty(Of QuickProjectBase)()

		Public Property QuickProjectControls As New ObservableCollection(Of Object)

		Private Property _selectedQuickProject As QuickProjectBase

		Public Property SelectedQuickProject As QuickProjectBase
			Get
				Return _selectedQuickProject
			End Get
			Set(value As QuickProjectBase)
				If Equals(_selectedQuickProject, value) Then Return
				_selectedQuickProject = value
				' The controls are rebuilt for the entry just selected; Nothing leaves none.
				QuickProjectControls.Clear()
				If _selectedQuickProject IsNot Nothing Then
					For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedQuickProject)
						QuickProjectControls.Add(control)
					Next
				End If
			End Set
		End Property

#End Region

		Public Sub New(mainControl As QuickProjectConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region "Commands"

		Private _addQuickProjectCommand As RelayCommand

		Public ReadOnly Property AddQuickProjectCommand As RelayCommand
			Get
				Return If(_addQuickProjectCommand, ProcessService.AssignCommand(_addQuickProjectCommand, New RelayCommand(AddressOf AddQuickProject)))
			End Get
		End Property

		''' <summary>
		''' The kind is picked in the add window; only OK appends the new entry and selects it.
		''' </summary>
		Private Sub AddQuickProject()
			Dim addWindow As New QuickProjectAddWindow
			addWindow.ShowDialog()
			If addWindow.ViewModel.DialogResult <> DialogResult.OK OrElse addWindow.ViewModel.SelectedQuickProject Is Nothing Then Return
			QuickProjects.Add(addWindow.ViewModel.SelectedQuickProject)
			SelectedQuickProject = addWindow.ViewModel.SelectedQuickProject
		End Sub

		Private _removeQuickProjectCommand As RelayCommand

		Public ReadOnly Property RemoveQuickProjectCommand As RelayCommand
			Get
				Return If(_removeQuickProjectCommand, ProcessService.AssignCommand(_removeQuickProjectCommand, New RelayCommand(AddressOf RemoveQuickProject)))
			End Get
		End Property

		''' <summary>
		''' Removes every selected entry; ToList takes a snapshot before the list changes.
		''' </summary>
		Private Sub RemoveQuickProject()
			SelectedQuickProjects.ToList().ForEach(Sub(x) QuickProjects.Remove(x))
			SelectedQuickProject = QuickProjects.OfType(Of QuickProjectBase).FirstOrDefault()
		End Sub

		Private _moveQuickProjectUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickProjectUpCommand As RelayCommand
			Get
				Return If(_moveQuickProjectUpCommand, ProcessService.AssignCommand(_moveQuickProjectUpCommand, New RelayCommand(AddressOf MoveQuickProjectUp)))
			End Get
		End Property

		Private Sub MoveQuickProjectUp()
			If SelectedQuickProject Is Nothing Then Return
			CollectionService.MoveUp(Of Object)(SelectedQuickProject, QuickProjects)
		End Sub

		Private _moveQuickProjectDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickProjectDownCommand As RelayCommand
			Get
				Return If(_moveQuickProjectDownCommand, ProcessService.AssignCommand(_moveQuickProjectDownCommand, New RelayCommand(AddressOf MoveQuickProjectDown)))
			End Get
		End Property

		Private Sub MoveQuickProjectDown()
			If SelectedQuickProject Is Nothing Then Return
			CollectionService.MoveDown(Of Object)(SelectedQuickProject, QuickProjects)
		End Sub

#End Region

	End Class

End Namespace
