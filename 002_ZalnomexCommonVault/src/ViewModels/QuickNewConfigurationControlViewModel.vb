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
	''' Edits the menus of quick new entries: the list of menus, the entries of the selected
	''' menu and the settings controls of the selected entry.
	''' </summary>
	Public Class QuickNewConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

		Public Property MainControl As QuickNewConfigurationControl

		Private Property _quickNewMenuContainers As New ObservableCollection(Of QuickNewMenuContainer)

		''' <summary>
		''' A newly assigned list selects its first menu, or Nothing when it is empty.
		''' </summary>
		Public Property QuickNewMenuContainers As ObservableCollection(Of QuickNewMenuContainer)
			Get
				Return _quickNewMenuContainers
			End Get
			Set(value As ObservableCollection(Of QuickNewMenuContainer))
				_quickNewMenuContainers = If(value, New ObservableCollection(Of QuickNewMenuContainer))
				SelectedQuickNewMenuContainer = _quickNewMenuContainers.FirstOrDefault()
			End Set
		End Property

		Private Property _selectedQuickNewMenuContainer As QuickNewMenuContainer

		Public Property SelectedQuickNewMenuContainer As QuickNewMenuContainer
			Get
				Return _selectedQuickNewMenuContainer
			End Get
			Set(value As QuickNewMenuContainer)
				If Equals(_selectedQuickNewMenuContainer, value) Then Return
				_selectedQuickNewMenuContainer = value
				' The first entry of the new menu is selected, or Nothing, which empties the
				' settings controls.
				SelectedQuickNew = If(_selectedQuickNewMenuContainer Is Nothing, Nothing, _selectedQuickNewMenuContainer.QuickNews.OfType(Of QuickNewBase).FirstOrDefault())
			End Set
		End Property

		''' <summary>
		''' Every selected entry of the selected menu; set by the control on each selection change.
		''' </summary>
		Public Property SelectedQuickNews As IEnumerable(Of QuickNewBase) = Enumerable.Empty(Of QuickNewBase)()

		Public Property QuickNewControls As New ObservableCollection(Of Object)

		Private Property _selectedQuickNew As QuickNewBase

		Public Property SelectedQuickNew As QuickNewBase
			Get
				Return _selectedQuickNew
			End Get
			Set(value As QuickNewBase)
				If Equals(_selectedQuickNew, value) Then Return
				_selectedQuickNew = value
				' The controls are rebuilt for the entry just selected; Nothing leaves none.
				QuickNewControls.Clear()
				If _selectedQuickNew IsNot Nothing Then
					For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedQuickNew)
						QuickNewControls.Add(control)
					Next
				End If
			End Set
		End Property

#End Region

		Public Sub New(mainControl As QuickNewConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region "Menu commands"

		Private _addQuickNewMenuContainerCommand As RelayCommand

		Public ReadOnly Property AddQuickNewMenuContainerCommand As RelayCommand
			Get
				Return If(_addQuickNewMenuContainerCommand, ProcessService.AssignCommand(_addQuickNewMenuContainerCommand, New RelayCommand(AddressOf AddQuickNewMenuContainer)))
			End Get
		End Property

		''' <summary>
		''' Asks for the menu's name; the new menu is appended and selected.
		''' </summary>
		Private Sub AddQuickNewMenuContainer()
			Dim response = DialogService.GetStringFromUser("Enter name", Nothing)
			If response.Item1 <> DialogResult.OK Then Return
			QuickNewMenuContainers.Add(New QuickNewMenuContainer(response.Item2))
			SelectedQuickNewMenuContainer = QuickNewMenuContainers.Last()
		End Sub

		Private _removeQuickNewMenuContainerCommand As RelayCommand

		Public ReadOnly Property RemoveQuickNewMenuContainerCommand As RelayCommand
			Get
				Return If(_removeQuickNewMenuContainerCommand, ProcessService.AssignCommand(_removeQuickNewMenuContainerCommand, New RelayCommand(AddressOf RemoveQuickNewMenuContainer)))
			End Get
		End Property

		Private Sub RemoveQuickNewMenuContainer()
			If SelectedQuickNewMenuContainer Is Nothing Then Return
			QuickNewMenuContainers.Remove(SelectedQuickNewMenuContainer)
			SelectedQuickNewMenuContainer = QuickNewMenuContainers.FirstOrDefault()
		End Sub

		Private _moveQuickNewMenuContainerUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickNewMenuContainerUpCommand As RelayCommand
			Get
				Return If(_moveQuickNewMenuContainerUpCommand, ProcessService.AssignCommand(_moveQuickNewMenuContainerUpCommand, New RelayCommand(AddressOf MoveQuickNewMenuContainerUp)))
			End Get
		End Property

		Private Sub MoveQuickNewMenuContainerUp()
			If SelectedQuickNewMenuContainer Is Nothing Then Return
			CollectionService.MoveUp(SelectedQuickNewMenuContainer, QuickNewMenuContainers)
		End Sub

		Private _moveQuickNewMenuContainerDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickNewMenuContainerDownCommand As RelayCommand
			Get
				Return If(_moveQuickNewMenuContainerDownCommand, ProcessService.AssignCommand(_moveQuickNewMenuContainerDownCommand, New RelayCommand(AddressOf MoveQuickNewMenuContainerDown)))
			End Get
		End Property

		Private Sub MoveQuickNewMenuContainerDown()
			If SelectedQuickNewMenuContainer Is Nothing Then Return
			CollectionService.MoveDown(SelectedQuickNewMenuContainer, QuickNewMenuContainers)
		End Sub

#End Region

#Region "Entry commands"

		Private _addQuickNewCommand As RelayCommand

		Public ReadOnly Property AddQuickNewCommand As RelayCommand
			Get
				Return If(_addQuickNewCommand, ProcessService.AssignCommand(_addQuickNewCommand, New RelayCommand(AddressOf AddQuickNew)))
			End Get
		End Property

		''' <summary>
		''' The kind of entry is picked in the add window; only OK appends it to the selected menu
		''' and selects it.
		''' </summary>
		Private Sub AddQuickNew()
			If SelectedQuickNewMenuContainer Is Nothing Then Return
			Dim addWindow As New QuickNewAddWindow
			addWindow.ShowDialog()
			If addWindow.ViewModel.DialogResult <> DialogResult.OK OrElse addWindow.ViewModel.SelectedQuickNew Is Nothing Then Return
			SelectedQuickNewMenuContainer.QuickNews.Add(addWindow.ViewModel.SelectedQuickNew)
			SelectedQuickNew = addWindow.ViewModel.SelectedQuickNew
		End Sub

		Private _removeQuickNewCommand As RelayCommand

		Public ReadOnly Property RemoveQuickNewCommand As RelayCommand
			Get
				Return If(_removeQuickNewCommand, ProcessService.AssignCommand(_removeQuickNewCommand, New RelayCommand(AddressOf RemoveQuickNew)))
			End Get
		End Property

		''' <summary>
		''' Removes every selected entry; ToList takes a snapshot before the menu changes.
		''' </summary>
		Private Sub RemoveQuickNew()
			If SelectedQuickNewMenuContainer Is Nothing Then Return
			SelectedQuickNews.ToList().ForEach(Sub(x) SelectedQuickNewMenuContainer.QuickNews.Remove(x))
			SelectedQuickNew = SelectedQuickNewMenuContainer.QuickNews.OfType(Of QuickNewBase).FirstOrDefault()
		End Sub

		Private _moveQuickNewUpCommand As RelayCommand

		Public ReadOnly Property MoveQuickNewUpCommand As RelayCommand
			Get
				Return If(_moveQuickNewUpCommand, ProcessService.AssignCommand(_moveQuickNewUpCommand, New RelayCommand(AddressOf MoveQuickNewUp)))
			End Get
		End Property

		Private Sub MoveQuickNewUp()
			If SelectedQuickNewMenuContainer Is Nothing OrElse SelectedQuickNew Is Nothing Then Return
			CollectionService.MoveUp(Of Object)(SelectedQuickNew, SelectedQuickNewMenuContainer.QuickNews)
		End Sub

		Private _moveQuickNewDownCommand As RelayCommand

		Public ReadOnly Property MoveQuickNewDownCommand As RelayCommand
			Get
				Return If(_moveQuickNewDownCommand, ProcessService.AssignCommand(_moveQuickNewDownCommand, New RelayCommand(AddressOf MoveQuickNewDown)))
			End Get
		End Property

		Private Sub MoveQuickNewDown()
			If SelectedQuickNewMenuContainer Is Nothing OrElse SelectedQuickNew Is Nothing Then Return
			CollectionService.MoveDown(Of Object)(SelectedQuickNew, SelectedQuickNewMenuContainer.QuickNews)
		End Sub

#End Region

	End Class

End Namespace
