Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

	''' <summary>
	''' Backs the dialog that picks the lifecycle states an entity may be moved to. The window's
	''' list offers the states of every lifecycle definition; the names picked there are the
	''' selections, and OK turns them into restrictions. DialogResult stays Cancel unless OK is
	''' clicked.
	''' </summary>
	Public Class RestrictionToStateAddWindowViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property DialogResult As DialogResult = DialogResult.Cancel

		Public Property MainWindow As RestrictionToStateAddWindow

		Public Property IncludeTransient As Boolean

		''' <summary>
		''' The display names of the states picked in the window's list, shown as its selections.
		''' </summary>
		Public Property Values As New ObservableCollection(Of String)

		''' <summary>
		''' One restriction per picked state; filled when OK is clicked.
		''' </summary>
		Public Property RestrictionToStates As New List(Of RestrictionToState)

		Public Sub New(mainWindow As RestrictionToStateAddWindow)
			Me.MainWindow = mainWindow

			' A state name shared by several lifecycle definitions is offered once.
			mainWindow.EntityListView.ItemsSource = VaultService.Instance.LifeCycleDefinitions.SelectMany(Function(x) x.StateArray).Select(Function(x) x.DispName).Distinct().OrderBy(Function(x) x).ToList()
			mainWindow.EntityListView.SelectionMode = SelectionMode.Multiple
			AddHandler mainWindow.EntityListView.SelectionChanged, AddressOf EntityListViewSelectionChanged
		End Sub

		Private Sub EntityListViewSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
			Values.Clear()
			For Each stateName In MainWindow.EntityListView.SelectedItems.OfType(Of String)()
				Values.Add(stateName)
			Next
		End Sub

#Region "Commands"

		Private _okCommand As RelayCommand

		Public ReadOnly Property OkCommand As RelayCommand
			Get
				Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
			End Get
		End Property

		''' <summary>
		''' The result is set before Close, so a caller reading it after ShowDialog sees it.
		''' </summary>
		Private Sub OkClick(parameter As Object)
			RestrictionToStates = Values.Select(Function(x) New RestrictionToState(x)).ToList()
			DialogResult = DialogResult.OK
			MainWindow.Close()
		End Sub

#End Region

	End Class

End Namespace
