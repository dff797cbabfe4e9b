Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' Edits the list of quick project menus. The quick projects of the selected menu are handed to
	''' the nested quick project control, which edits them in place.
	''' </summary>
	Public Class QuickProjectMainConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The menu setter reaches the nested quick project control through this, so it must be
		''' set, as the constructor does, before any menu is selected.
		''' </summary>
		Public Property MainControl As QuickProjectMainConfigurationControl

		''' <summary>
		''' Starts as an empty list, so the commands can add menus before any list is assigned.
		''' </summary>
		Private Property _quickProjectMenuContainers As New ObservableCollection(Of QuickProjectMenuContainer)

		''' <summary>
		''' A newly assigned list selects its first menu, or Nothing when it is empty.
		''' </summary>
		Public Property QuickProjectMenuContainers As ObservableCollection(Of QuickProjectMenuContainer)
			Get
				Return _quickProjectMenuContainers
			End Get
			Set(value As ObservableCollection(Of QuickProjectMenuContainer))
				' Nothing becomes a fresh empty list, so the getter never returns Nothing.
				_quickProjectMenuContainers = If(value, New ObservableCollection(Of QuickProjectMenuContainer))
				' No equality guard here: even the same list reselects its first menu, which hands
				' that menu's projects to the nested control.
				SelectedQuickProjectMenuContainer = _quickProjectMenuContainers.FirstOrDefault()
			End Set
		End Property

		Private Property _selectedQuickProjectMenuContainer As QuickProjectMenuContainer

		Public Property SelectedQuickProjectMenuContainer As QuickProjectMenuContainer
			Get
				Return _selectedQuickProjectMenuContainer
			End Get
			Set(value As QuickProjectMenuContainer)
				' Reselecting the current menu leaves the nested control's list and selection as
				' they are.
				If Equals(_selectedQuickProjectMenuContainer, value) Then Return
				_selectedQuickProjectMenuContainer = value
				' The nested control edits the menu's own list; with no menu it gets an empty one.
				Dim quickProjectsViewModel = MainControl.QuickProjectConfigurationControl.ViewModel
				If _selectedQuickProjectMenuContainer Is Nothing Then
					' This new list belongs to no menu, so anything added in the nested control
					' while no menu is selected is kept nowhere.
					quickProjectsViewModel.QuickProjects = New ObservableCollection(Of Object)
					quickProjectsViewModel.SelectedQuickProject = Nothing
				Else
					' The same instance is passed, not a copy. QuickProjects is set before
					' SelectedQuickProject, so the entry being selected is already in the nested
					' list.
					quickProjectsViewModel.QuickProjects = _selectedQuickProjectMenuContainer.QuickProjects
					' The first project of the menu is selected, or Nothing, which leaves the
					' nested control with no settings controls.
					quickProjectsViewModel.SelectedQuickProject = _selectedQuickProjectMenuContainer.QuickProjects.OfType(Of QuickProjectBase).FirstOrDefault()
				End If
			End Set
		End Property

		Public Sub New(mainControl As QuickProjectMainConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region "Commands"

		Private _addQuickProjectMenuContainerCommand As RelayCommand

		Public ReadOnly Property AddQuickProjectMenuContainerCommand As RelayCommand
			Get
				Return If(_addQuickProjectMenuContainerCommand, ProcessService.AssignCommand(_addQuickProjectMenuContainerCommand, New RelayCommand(AddressOf AddQuickProjectMenuContainer)))
			End Get
		End Property

		''' <summary>
		''' Asks for the menu's name; the new menu is appended and selected.
		''' </summary>
		Private Sub AddQuickProjectMenuContainer()
			Dim response = DialogService.GetStringFromUser("Enter name", Nothing)
			If response.Item1 <> DialogResult.OK Then Return
			QuickProjectMenuContainers.Add(New QuickProjectMenuContainer(response.Item2))
			' Add appends, so Last is the new menu. Selecting it gives the nested control its
			' empty project list.
			SelectedQuickProjectMenuContainer = QuickProjectMenuContainers.Last()
		End Sub

		Private _removeQuickProjectMenuContainerCommand As RelayCommand

		Public ReadOnly Property RemoveQuickProjectMenuContainerCommand As RelayCommand
			Get
				Return If(_removeQuickProjectMenuContainerCommand, ProcessService.AssignCommand(_removeQuickProjectMenuContainerCommand, New RelayCommand(AddressOf RemoveQuickProjectMenuContainer)))
			End Get
		End Property

		Private Sub RemoveQuickProjectMenuContainer()
			If SelectedQuickProjectMenuContainer Is Nothing Then Return
			QuickProjectMenuContainers.Remove(SelectedQuickProjectMenuContainer)
			' The first remaining menu is selected. Once none remain, the nested control gets a
			' fresh empty list and no selection.
			SelectedQuickProjectMenuContainer = QuickProjectMenuContainers.FirstOrDefault()
		End Sub

		Private _moveQuickProjectMenuContainerUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickProjectMenuContainerUpCommand As RelayCommand
			Get
				Return If(_moveQuickProjectMenuContainerUpCommand, ProcessService.AssignCommand(_moveQuickProjectMenuContainerUpCommand, New RelayCommand(AddressOf MoveQuickProjectMenuContainerUp)))
			End Get
		End Property

		Private Sub MoveQuickProjectMenuContainerUp()
			If SelectedQuickProjectMenuContainer Is Nothing Then Return
			' The guard keeps Nothing from reaching CollectionService; moving down below follows
			' the same rule.
			CollectionService.MoveUp(SelectedQuickProjectMenuContainer, QuickProjectMenuContainers)
		End Sub

		Private _moveQuickProjectMenuContainerDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickProjectMenuContainerDownCommand As RelayCommand
			Get
				Return If(_moveQuickProjectMenuContainerDownCommand, ProcessService.AssignCommand(_moveQuickProjectMenuContainerDownCommand, New RelayCommand(AddressOf MoveQuickProjectMenuContainerDown)))
			End Get
		End Property

		Private Sub MoveQuickProjectMenuContainerDown()
			If SelectedQuickProjectMenuContainer Is Nothing Then Return
			CollectionService.MoveDown(SelectedQuickProjectMenuContainer, QuickProjectMenuContainers)
		End Sub

#End Region

	End Class

End Namespace
