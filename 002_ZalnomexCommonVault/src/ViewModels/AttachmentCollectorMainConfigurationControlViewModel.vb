Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Lists the named menus of attachment collectors; the selected menu's collectors are handed
	''' to the child configuration control.
	''' </summary>
	Public Class AttachmentCollectorMainConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As AttachmentCollectorMainConfigurationControl

		Public Sub New(mainControl As AttachmentCollectorMainConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		''' <summary>
		''' Backing store of the menus; each menu holds its own entity classes and its own collector
		''' collection.
		''' </summary>
		Private _attachmentCollectorMenuContainers As New ObservableCollection(Of AttachmentCollectorMenuContainer)
		Public Property AttachmentCollectorMenuContainers As ObservableCollection(Of AttachmentCollectorMenuContainer)
			Get
				Return _attachmentCollectorMenuContainers
			End Get
			Set(value As ObservableCollection(Of AttachmentCollectorMenuContainer))
				' Nothing is replaced by an empty collection; any other value is kept as the same
				' instance and edited in place.
				_attachmentCollectorMenuContainers = If(value, New ObservableCollection(Of AttachmentCollectorMenuContainer))
				' Selecting the first menu runs the setter below, which completes its entity
				' classes and hands its collectors to the child control.
				SelectedAttachmentCollectorMenuContainer = _attachmentCollectorMenuContainers.FirstOrDefault()
			End Set
		End Property

		Private _selectedAttachmentCollectorMenuContainer As AttachmentCollectorMenuContainer
		Public Property SelectedAttachmentCollectorMenuContainer As AttachmentCollectorMenuContainer
			Get
				Return _selectedAttachmentCollectorMenuContainer
			End Get
			Set(value As AttachmentCollectorMenuContainer)
				' Selecting the menu that is already selected returns here, so the entity-class
				' check and the hand-over to the child are skipped.
				If Equals(_selectedAttachmentCollectorMenuContainer, value) Then Return

				_selectedAttachmentCollectorMenuContainer = value
				If value Is Nothing Then Return
				' The menu can be shown on files and, in the professional edition, on items.
				If Not value.EntityClasses.Any(Function(x) x.ClassId = "FILE") Then value.EntityClasses.Add(New EntityClass("FILE"))
				' Each class is added only when no entry with that ClassId exists, so selecting a
				' menu again never duplicates FILE or ITEM. Because this runs on selection, a menu
				' that has been selected carries these classes even if nothing else is edited.
				If VaultService.Instance.IsProfessional AndAlso Not value.EntityClasses.Any(Function(x) x.ClassId = "ITEM") Then value.EntityClasses.Add(New EntityClass("ITEM"))
				' The child edits the menu's own collection.
				MainControl.AttachmentCollectorConfigurationControl.ViewModel.AttachmentCollectors = value.AttachmentCollectors
			End Set
		End Property

		Private _addAttachmentCollectorMenuContainerCommand As RelayCommand
		Public ReadOnly Property AddAttachmentCollectorMenuContainerCommand As RelayCommand
			Get
				' Returns the cached command when the field is set; otherwise returns what
				' ProcessService.AssignCommand gives for the field and a new RelayCommand.
				Return If(_addAttachmentCollectorMenuContainerCommand, ProcessService.AssignCommand(_addAttachmentCollectorMenuContainerCommand, New RelayCommand(AddressOf AddAttachmentCollectorMenuContainer)))
			End Get
		End Property

		Private Sub AddAttachmentCollectorMenuContainer()
			Dim response = DialogService.GetStringFromUser("Enter name", Nothing)
			' Only an OK result adds a menu; the typed input becomes its name, and no check is
			' made here for empty or repeated names.
			If response.result <> DialogResult.OK Then Return

			AttachmentCollectorMenuContainers.Add(New AttachmentCollectorMenuContainer(response.input))
			' Add appends, so Last is the new menu; selecting it hands its collector list to the
			' child.
			SelectedAttachmentCollectorMenuContainer = AttachmentCollectorMenuContainers.Last()
		End Sub

		Private _removeAttachmentCollectorMenuContainerCommand As RelayCommand
		Public ReadOnly Property RemoveAttachmentCollectorMenuContainerCommand As RelayCommand
			Get
				Return If(_removeAttachmentCollectorMenuContainerCommand, ProcessService.AssignCommand(_removeAttachmentCollectorMenuContainerCommand, New RelayCommand(AddressOf RemoveAttachmentCollectorMenuContainer)))
			End Get
		End Property

		Private Sub RemoveAttachmentCollectorMenuContainer()
			' Without a selected menu there is nothing to remove.
			If SelectedAttachmentCollectorMenuContainer Is Nothing Then Return

			AttachmentCollectorMenuContainers.Remove(SelectedAttachmentCollectorMenuContainer)
			' The first remaining menu is selected next, or Nothing once the list is empty.
			SelectedAttachmentCollectorMenuContainer = AttachmentCollectorMenuContainers.FirstOrDefault()
		End Sub

		Private _moveAttachmentCollectorMenuContainerUpCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentCollectorMenuContainerUpCommand As RelayCommand
			Get
				' Here the type argument is inferred from the two arguments, which share the menu
				' container type, unlike the collector lists that hold Object.
				Return If(_moveAttachmentCollectorMenuContainerUpCommand, ProcessService.AssignCommand(_moveAttachmentCollectorMenuContainerUpCommand, New RelayCommand(Sub() CollectionService.MoveUp(SelectedAttachmentCollectorMenuContainer, AttachmentCollectorMenuContainers))))
			End Get
		End Property

		Private _moveAttachmentCollectorMenuContainerDownCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentCollectorMenuContainerDownCommand As RelayCommand
			Get
				Return If(_moveAttachmentCollectorMenuContainerDownCommand, ProcessService.AssignCommand(_moveAttachmentCollectorMenuContainerDownCommand, New RelayCommand(Sub() CollectionService.MoveDown(SelectedAttachmentCollectorMenuContainer, AttachmentCollectorMenuContainers))))
			End Get
		End Property

	End Class
End Namespace
