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
	''' Edits the attachment collectors of one menu: add (through the add window), remove, move,
	''' and shows the editing controls of the selected collector.
	''' </summary>
	Public Class AttachmentCollectorConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As AttachmentCollectorConfigurationControl

		''' <summary>
		''' The editing controls of the selected collector.
		''' </summary>
		Public Property AttachmentCollectorControls As New ObservableCollection(Of Object)

		''' <summary>
		''' Backing store for the collectors being edited; its items are typed as Object, so the
		''' selection logic filters them with OfType(Of AttachmentCollectorBase).
		''' </summary>
		Private _attachmentCollectors As New ObservableCollection(Of Object)
		Public Property AttachmentCollectors As ObservableCollection(Of Object)
			Get
				Return _attachmentCollectors
			End Get
			Set(value As ObservableCollection(Of Object))
				' Nothing is replaced by an empty collection, so later Add, Remove and OfType
				' calls always have a list. Any other value is kept as the same instance, so edits
				' here change the menu's collection that the main view model passes in.
				_attachmentCollectors = If(value, New ObservableCollection(Of Object))
				' Selecting the first collector rebuilds the editing controls; for an empty list
				' the selection becomes Nothing and the controls are cleared.
				SelectedAttachmentCollector = _attachmentCollectors.OfType(Of AttachmentCollectorBase)().FirstOrDefault()
			End Set
		End Property

		''' <summary>
		''' Multi-selection read only by the remove command; unlike SelectedAttachmentCollector it
		''' drives no editing controls.
		''' </summary>
		Public Property SelectedAttachmentCollectors As IEnumerable(Of AttachmentCollectorBase) = Enumerable.Empty(Of AttachmentCollectorBase)()

		Private _selectedAttachmentCollector As AttachmentCollectorBase
		Public Property SelectedAttachmentCollector As AttachmentCollectorBase
			Get
				Return _selectedAttachmentCollector
			End Get
			Set(value As AttachmentCollectorBase)
				' Setting the collector that is already selected returns here, so its controls are
				' not rebuilt.
				If Equals(_selectedAttachmentCollector, value) Then Return

				_selectedAttachmentCollector = value
				' Clearing comes before the Nothing check, so a Nothing selection leaves no
				' controls shown.
				AttachmentCollectorControls.Clear()
				If value Is Nothing Then Return
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					AttachmentCollectorControls.Add(control)
				Next
			End Set
		End Property
#End Region

#Region "Constructor"
		Public Sub New(mainControl As AttachmentCollectorConfigurationControl)
			Me.MainControl = mainControl
		End Sub
#End Region

#Region "Commands"
		Private _addAttachmentCollectorCommand As RelayCommand
		Public ReadOnly Property AddAttachmentCollectorCommand As RelayCommand
			Get
				' Returns the cached command when the field is set; otherwise returns the result
				' of ProcessService.AssignCommand, given the field and a new RelayCommand for
				' AddAttachmentCollector.
				Return If(_addAttachmentCollectorCommand, ProcessService.AssignCommand(_addAttachmentCollectorCommand, New RelayCommand(AddressOf AddAttachmentCollector)))
			End Get
		End Property

		Private Sub AddAttachmentCollector()
			Dim addWindow As New AttachmentCollectorAddWindow()
			addWindow.ShowDialog()
			' Cancelling the dialog, or confirming it with no collector chosen, leaves the list
			' unchanged.
			If addWindow.ViewModel.DialogResult <> DialogResult.OK OrElse addWindow.ViewModel.SelectedAttachmentCollector Is Nothing Then Return

			AttachmentCollectors.Add(addWindow.ViewModel.SelectedAttachmentCollector)
			SelectedAttachmentCollector = addWindow.ViewModel.SelectedAttachmentCollector
		End Sub

		Private _removeAttachmentCollectorCommand As RelayCommand
		Public ReadOnly Property RemoveAttachmentCollectorCommand As RelayCommand
			Get
				Return If(_removeAttachmentCollectorCommand, ProcessService.AssignCommand(_removeAttachmentCollectorCommand, New RelayCommand(AddressOf RemoveAttachmentCollector)))
			End Get
		End Property

		Private Sub RemoveAttachmentCollector()
			' ToList snapshots the selection before any item is removed; each selected collector
			' is then removed from the list one by one.
			SelectedAttachmentCollectors.ToList().ForEach(Sub(x) AttachmentCollectors.Remove(x))
			' Afterwards the first remaining collector is selected, or Nothing when the list is
			' empty.
			SelectedAttachmentCollector = AttachmentCollectors.OfType(Of AttachmentCollectorBase)().FirstOrDefault()
		End Sub

		Private _moveAttachmentCollectorUpCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentCollectorUpCommand As RelayCommand
			Get
				' The explicit Of Object matches the list's element type, because the selected
				' collector is typed as AttachmentCollectorBase.
				Return If(_moveAttachmentCollectorUpCommand, ProcessService.AssignCommand(_moveAttachmentCollectorUpCommand, New RelayCommand(Sub() CollectionService.MoveUp(Of Object)(SelectedAttachmentCollector, AttachmentCollectors))))
			End Get
		End Property

		Private _moveAttachmentCollectorDownCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentCollectorDownCommand As RelayCommand
			Get
				Return If(_moveAttachmentCollectorDownCommand, ProcessService.AssignCommand(_moveAttachmentCollectorDownCommand, New RelayCommand(Sub() CollectionService.MoveDown(Of Object)(SelectedAttachmentCollector, AttachmentCollectors))))
			End Get
		End Property
#End Region

	End Class
End Namespace
