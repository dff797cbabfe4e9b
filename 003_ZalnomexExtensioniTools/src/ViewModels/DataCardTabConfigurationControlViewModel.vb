' Keeps the tabs of a data card being configured, along with the controls of whichever tab is
' selected. Both collections are ObservableCollection, so bound views see each add, remove and
' clear. Assigning SelectedDataCardTab rebuilds DataCardTabControls from that tab's
' ToCommoniToolsConfigurationControls. The add, remove and move commands all act through
' SelectedDataCardTab, so adding a tab also selects it and removing one moves the selection.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services

Namespace ViewModels
	Public Class DataCardTabConfigurationControlViewModel
		Implements INotifyPropertyChanged

#Region " Properties "

		''' <summary>
		''' A collection of controls - eg. DataCardPropertyVaultTextBox, etc.
		''' </summary>
		Public Property DataCardTabControls As ObservableCollection(Of Object) = New ObservableCollection(Of Object)()
		''' <summary>
		''' A collection of tabs
		''' </summary>
		Public Property DataCardTabs As ObservableCollection(Of Object) = New ObservableCollection(Of Object)()
		''' <summary>
		''' The selected data card tab
		''' </summary>
		Public Property SelectedDataCardTab As DataCardTabBase
			Get
				Return _selectedDataCardTab
			End Get
			Set(value As DataCardTabBase)
				' Reselecting the tab already selected returns before the clear, so its control
				' list is not rebuilt.
				If Equals(SelectedDataCardTab, value) Then
					Return
				End If

				_selectedDataCardTab = value

				' The old tab's controls are removed before the new tab's are added, so the list
				' holds only the current tab's controls.
				DataCardTabControls.Clear()
				' Setting Nothing leaves DataCardTabControls empty.
				If _selectedDataCardTab IsNot Nothing Then
					For Each tabControl As Object In _selectedDataCardTab.ToCommoniToolsConfigurationControls()
						DataCardTabControls.Add(tabControl)
					Next
				End If
			End Set
		End Property
		''' <summary>
		''' This is an auto-property rather than a field. The getter and setter use it to store the
		''' value without running the rebuild in SelectedDataCardTab again.
		''' </summary>
		Private Property _selectedDataCardTab As DataCardTabBase

#End Region

#Region " Commands "

		Public ReadOnly Property AddDataCardTabCommand() As RelayCommand
			Get
				' The command is built on first read. If returns the stored command when it is
				' set; otherwise the field and a new RelayCommand go to
				' ProcessService.AssignCommand, and its result is returned.
				Return If(_addDataCardTabCommand, ProcessService.AssignCommand(_addDataCardTabCommand, New RelayCommand(AddressOf AddDataCardTab)))
			End Get
		End Property
		Private _addDataCardTabCommand As RelayCommand
		Private Sub AddDataCardTab()
			' Item1 holds the dialog result and Item2 the entered text. Any result other than OK
			' adds no tab.
			Dim result = DialogService.GetStringFromUser("Enter name", Nothing)
			If result.Item1 = DialogResult.OK Then

				Dim tab = New DataCardTabControlTab(result.Item2)

				DataCardTabs.Add(tab)
				' Last() is the tab just added, so the new tab becomes the selection and its
				' controls fill DataCardTabControls.
				SelectedDataCardTab = DataCardTabs.Last()
			End If
		End Sub

		Public ReadOnly Property RemoveDataCardTabCommand() As RelayCommand
			Get
				Return If(_removeDataCardTabCommand, ProcessService.AssignCommand(_removeDataCardTabCommand, New RelayCommand(AddressOf RemoveDataCardTab)))
			End Get
		End Property
		Private _removeDataCardTabCommand As RelayCommand
		Private Sub RemoveDataCardTab()
			If SelectedDataCardTab IsNot Nothing Then
				DataCardTabs.Remove(SelectedDataCardTab)
				' Falls back to the first remaining tab. With none left, the selection becomes
				' Nothing and no controls stay listed.
				SelectedDataCardTab = DataCardTabs.FirstOrDefault()
			End If
		End Sub

		Public ReadOnly Property MoveDataCardTabUpCommand() As RelayCommand
			Get
				Return If(_moveDataCardTabUpCommand, ProcessService.AssignCommand(_moveDataCardTabUpCommand, New RelayCommand(AddressOf MoveDataCardTabUp)))
			End Get
		End Property
		Private _moveDataCardTabUpCommand As RelayCommand
		Private Sub MoveDataCardTabUp()
			' Only the selected tab and DataCardTabs are passed to the service. No selection is
			' assigned here, and DataCardTabControls is not rebuilt.
			CollectionService.MoveUp(Of Object)(SelectedDataCardTab, DataCardTabs)
		End Sub

		Public ReadOnly Property MoveDataCardTabDownCommand() As RelayCommand
			Get
				Return If(_moveDataCardTabDownCommand, ProcessService.AssignCommand(_moveDataCardTabDownCommand, New RelayCommand(AddressOf MoveDataCardTabDown)))
			End Get
		End Property
		Private _moveDataCardTabDownCommand As RelayCommand
		Private Sub MoveDataCardTabDown()
			' Mirrors MoveDataCardTabUp: only the selected tab and the list are passed, and the
			' selection and control list are left alone.
			CollectionService.MoveDown(Of Object)(SelectedDataCardTab, DataCardTabs)
		End Sub

#End Region

#Region " Events "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

	End Class
End Namespace
