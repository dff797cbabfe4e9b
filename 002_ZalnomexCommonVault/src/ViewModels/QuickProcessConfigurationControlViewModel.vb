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
	''' Edits the menus of quick processes: the list of menus, the entries of the selected
	''' menu and the settings controls of the selected entry.
	''' </summary>
	Public Class QuickProcessConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

		Public Property MainControl As QuickProcessConfigurationControl

		Private Property _quickProcessMenuContainers As New ObservableCollection(Of QuickProcessMenuContainer)

		''' <summary>
		''' A newly assigned list selects its first menu, or Nothing when it is empty.
		''' </summary>
		Public Property QuickProcessMenuContainers As ObservableCollection(Of QuickProcessMenuContainer)
			Get
				Return _quickProcessMenuContainers
			End Get
			Set(value As ObservableCollection(Of QuickProcessMenuContainer))
				' Assigning Nothing gives a fresh empty list, so the getter never returns Nothing,
				' and Add, Remove, Last and FirstOrDefault in the commands need no null check.
				_quickProcessMenuContainers = If(value, New ObservableCollection(Of QuickProcessMenuContainer))
				' This setter has no equality guard, so even reassigning the same list reselects
				' its first menu. Through the menu setter this also selects that menu's first
				' entry and rebuilds QuickProcessControls; a list of three menus ends with menu
				' one, its first entry and that entry's controls shown.
				SelectedQuickProcessMenuContainer = _quickProcessMenuContainers.FirstOrDefault()
			End Set
		End Property

		Private Property _selectedQuickProcessMenuContainer As QuickProcessMenuContainer

		Public Property SelectedQuickProcessMenuContainer As QuickProcessMenuContainer
			Get
				Return _selectedQuickProcessMenuContainer
			End Get
			Set(value As QuickProcessMenuContainer)
				' Equals(a, b) also treats two Nothing values as equal, so reselecting the current
				' menu, or clearing an already empty selection, keeps the current entry and its
				' controls instead of jumping back to the first entry.
				If Equals(_selectedQuickProcessMenuContainer, value) Then Return
				' The field is set before SelectedQuickProcess changes. OfType in the next step
				' skips any item in the menu's list that is not a QuickProcessBase.
				_selectedQuickProcessMenuContainer = value
				' The first entry of the new menu is selected, or Nothing, which empties the
				' settings controls.
				SelectedQuickProcess = If(_selectedQuickProcessMenuContainer Is Nothing, Nothing, _selectedQuickProcessMenuContainer.QuickProcesses.OfType(Of QuickProcessBase).FirstOrDefault())
			End Set
		End Property

		''' <summary>
		''' Every selected entry of the selected menu; set by the control on each selection change.
		''' </summary>
		Public Property SelectedQuickProcesses As IEnumerable(Of QuickProcessBase) = Enumerable.Empty(Of QuickProcessBase)()

		''' <summary>
		''' SelectedQuickProcess clears and refills this instance rather than assigning a new
		''' collection, so a view bound to it follows each rebuild.
		''' </summary>
		Public Property QuickProcessControls As New ObservableCollection(Of Object)

		Private Property _selectedQuickProcess As QuickProcessBase

		Public Property SelectedQuickProcess As QuickProcessBase
			Get
				Return _selectedQuickProcess
			End Get
			Set(value As QuickProcessBase)
				' Reselecting the same entry does not rebuild its controls, so a second assignment
				' of Nothing is also a no-op.
				If Equals(_selectedQuickProcess, value) Then Return
				_selectedQuickProcess = value
				' The controls are rebuilt for the entry just selected; Nothing leaves none.
				QuickProcessControls.Clear()
				If _selectedQuickProcess IsNot Nothing Then
					' The service builds the controls from the entry, and they are added in the
					' order it returns them.
					For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedQuickProcess)
						QuickProcessControls.Add(control)
					Next
				End If
			End Set
		End Property

#End Region

		''' <summary>
		''' Only the control is stored; the menu list starts empty and nothing is selected until a
		''' list is assigned or a menu is added.
		''' </summary>
		Public Sub New(mainControl As QuickProcessConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region "Menu commands"

		Private _addQuickProcessMenuContainerCommand As RelayCommand

		Public ReadOnly Property AddQuickProcessMenuContainerCommand As RelayCommand
			Get
				' Once the field holds a command, If returns it without building another
				' RelayCommand. Every command property in this class has this form.
				Return If(_addQuickProcessMenuContainerCommand, ProcessService.AssignCommand(_addQuickProcessMenuContainerCommand, New RelayCommand(AddressOf AddQuickProcessMenuContainer)))
			End Get
		End Property

		''' <summary>
		''' Asks for the menu's name; the new menu is appended and selected.
		''' </summary>
		Private Sub AddQuickProcessMenuContainer()
			' Item1 is the dialog result and Item2 the typed text. The text itself is not checked,
			' so OK with any name adds a menu.
			Dim response = DialogService.GetStringFromUser("Enter name", Nothing)
			If response.Item1 <> DialogResult.OK Then Return
			QuickProcessMenuContainers.Add(New QuickProcessMenuContainer(response.Item2))
			' Add appends, so Last is the new menu. Selecting it shows its entry list and, with no
			' first entry, leaves QuickProcessControls empty.
			SelectedQuickProcessMenuContainer = QuickProcessMenuContainers.Last()
		End Sub

		Private _removeQuickProcessMenuContainerCommand As RelayCommand

		Public ReadOnly Property RemoveQuickProcessMenuContainerCommand As RelayCommand
			Get
				Return If(_removeQuickProcessMenuContainerCommand, ProcessService.AssignCommand(_removeQuickProcessMenuContainerCommand, New RelayCommand(AddressOf RemoveQuickProcessMenuContainer)))
			End Get
		End Property

		Private Sub RemoveQuickProcessMenuContainer()
			If SelectedQuickProcessMenuContainer Is Nothing Then Return
			QuickProcessMenuContainers.Remove(SelectedQuickProcessMenuContainer)
			' The first remaining menu is selected, not a neighbour: removing B from A, B, C
			' selects A. Removing the last menu selects Nothing, which also clears the entry and
			' its controls.
			SelectedQuickProcessMenuContainer = QuickProcessMenuContainers.FirstOrDefault()
		End Sub

		Private _moveQuickProcessMenuContainerUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickProcessMenuContainerUpCommand As RelayCommand
			Get
				Return If(_moveQuickProcessMenuContainerUpCommand, ProcessService.AssignCommand(_moveQuickProcessMenuContainerUpCommand, New RelayCommand(AddressOf MoveQuickProcessMenuContainerUp)))
			End Get
		End Property

		Private Sub MoveQuickProcessMenuContainerUp()
			If SelectedQuickProcessMenuContainer Is Nothing Then Return
			' The guard keeps Nothing from reaching CollectionService.
			CollectionService.MoveUp(SelectedQuickProcessMenuContainer, QuickProcessMenuContainers)
		End Sub

		Private _moveQuickProcessMenuContainerDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickProcessMenuContainerDownCommand As RelayCommand
			Get
				Return If(_moveQuickProcessMenuContainerDownCommand, ProcessService.AssignCommand(_moveQuickProcessMenuContainerDownCommand, New RelayCommand(AddressOf MoveQuickProcessMenuContainerDown)))
			End Get
		End Property

		Private Sub MoveQuickProcessMenuContainerDown()
			If SelectedQuickProcessMenuContainer Is Nothing Then Return
			CollectionService.MoveDown(SelectedQuickProcessMenuContainer, QuickProcessMenuContainers)
		End Sub

#End Region

#Region "Entry commands"

		Private _addQuickProcessCommand As RelayCommand

		Public ReadOnly Property AddQuickProcessCommand As RelayCommand
			Get
				Return If(_addQuickProcessCommand, ProcessService.AssignCommand(_addQuickProcessCommand, New RelayCommand(AddressOf AddQuickProcess)))
			End Get
		End Property

		''' <summary>
		''' The kind of entry is picked in the add window; only OK appends it to the selected menu
		''' and selects it.
		''' </summary>
		Private Sub AddQuickProcess()
			If SelectedQuickProcessMenuContainer Is Nothing Then Return
			Dim addWindow As New QuickProcessAddWindow
			addWindow.ShowDialog()
			' Both OK and a chosen kind are needed; otherwise the menu is left unchanged.
			If addWindow.ViewModel.DialogResult <> DialogResult.OK OrElse addWindow.ViewModel.SelectedQuickProcess Is Nothing Then Return
			' The object added is the one then assigned to SelectedQuickProcess, so the settings
			' controls edit the entry held in the menu.
			SelectedQuickProcessMenuContainer.QuickProcesses.Add(addWindow.ViewModel.SelectedQuickProcess)
			SelectedQuickProcess = addWindow.ViewModel.SelectedQuickProcess
		End Sub

		Private _removeQuickProcessCommand As RelayCommand

		Public ReadOnly Property RemoveQuickProcessCommand As RelayCommand
			Get
				Return If(_removeQuickProcessCommand, ProcessService.AssignCommand(_removeQuickProcessCommand, New RelayCommand(AddressOf RemoveQuickProcess)))
			End Get
		End Property

		''' <summary>
		''' Removes every selected entry; ToList takes a snapshot before the menu changes.
		''' </summary>
		Private Sub RemoveQuickProcess()
			If SelectedQuickProcessMenuContainer Is Nothing Then Return
			' With no entries selected nothing is removed, but the next step still moves the
			' selection to the first entry.
			SelectedQuickProcesses.ToList().ForEach(Sub(x) SelectedQuickProcessMenuContainer.QuickProcesses.Remove(x))
			' The first remaining entry is selected, or Nothing once the menu is empty, which
			' clears the settings controls.
			SelectedQuickProcess = SelectedQuickProcessMenuContainer.QuickProcesses.OfType(Of QuickProcessBase).FirstOrDefault()
		End Sub

		Private _moveQuickProcessUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickProcessUpCommand As RelayCommand
			Get
				Return If(_moveQuickProcessUpCommand, ProcessService.AssignCommand(_moveQuickProcessUpCommand, New RelayCommand(AddressOf MoveQuickProcessUp)))
			End Get
		End Property

		Private Sub MoveQuickProcessUp()
			' Moving needs both a menu and an entry. Only SelectedQuickProcess moves, even when
			' several entries are selected, whereas removal acts on all of SelectedQuickProcesses.
			If SelectedQuickProcessMenuContainer Is Nothing OrElse SelectedQuickProcess Is Nothing Then Return
			' Of Object is given explicitly so the QuickProcessBase entry can be moved within the
			' menu's list, whose items this class filters with OfType.
			CollectionService.MoveUp(Of Object)(SelectedQuickProcess, SelectedQuickProcessMenuContainer.QuickProcesses)
		End Sub

		Private _moveQuickProcessDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickProcessDownCommand As RelayCommand
			Get
				Return If(_moveQuickProcessDownCommand, ProcessService.AssignCommand(_moveQuickProcessDownCommand, New RelayCommand(AddressOf MoveQuickProcessDown)))
			End Get
		End Property

		Private Sub MoveQuickProcessDown()
			If SelectedQuickProcessMenuContainer Is Nothing OrElse SelectedQuickProcess Is Nothing Then Return
			CollectionService.MoveDown(Of Object)(SelectedQuickProcess, SelectedQuickProcessMenuContainer.QuickProcesses)
		End Sub

#End Region

	End Class

End Namespace
