Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the list of attachment validators: adds one of the offered kinds, removes, moves,
	''' and shows the editing controls of the selected validator.
	''' </summary>
	Public Class AttachmentValidatorConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As AttachmentValidatorConfigurationControl

		''' <summary>
		''' Editing controls of the selected validator, cleared and refilled whenever the selection
		''' changes.
		''' </summary>
		Public Property AttachmentValidatorControls As New ObservableCollection(Of Object)

		''' <summary>
		''' Backing store of the validators; items are typed as Object, so selection filters them
		''' with OfType(Of AttachmentValidatorBase).
		''' </summary>
		Private _attachmentValidators As New ObservableCollection(Of Object)
		Public Property AttachmentValidators As ObservableCollection(Of Object)
			Get
				Return _attachmentValidators
			End Get
			Set(value As ObservableCollection(Of Object))
				' Nothing becomes an empty collection; any other value is kept as the same
				' instance and edited in place.
				_attachmentValidators = If(value, New ObservableCollection(Of Object))
				' The first validator is selected, which fills the controls; an empty list selects
				' Nothing and clears them.
				SelectedAttachmentValidator = _attachmentValidators.OfType(Of AttachmentValidatorBase)().FirstOrDefault()
			End Set
		End Property

		Private _selectedAttachmentValidator As AttachmentValidatorBase
		Public Property SelectedAttachmentValidator As AttachmentValidatorBase
			Get
				Return _selectedAttachmentValidator
			End Get
			Set(value As AttachmentValidatorBase)
				' Re-selecting the current validator returns here without rebuilding its controls.
				If Equals(_selectedAttachmentValidator, value) Then Return

				_selectedAttachmentValidator = value
				' Cleared before the Nothing check, so deselecting leaves no controls shown.
				AttachmentValidatorControls.Clear()
				If value Is Nothing Then Return
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					AttachmentValidatorControls.Add(control)
				Next
			End Set
		End Property

		''' <summary>
		''' Fresh validators of every kind; the picked one is added as it is.
		''' </summary>
		Public Property NewAttachmentValidators As New ObservableCollection(Of AttachmentValidatorBase)(Services.ConfigurationService.GetNewAttachmentValidateList())

		''' <summary>
		''' Kind chosen from NewAttachmentValidators; the add command puts this very instance into
		''' the list rather than a copy.
		''' </summary>
		Public Property SelectedNewAttachmentValidator As AttachmentValidatorBase
#End Region

#Region "Constructor"
		Public Sub New(mainControl As AttachmentValidatorConfigurationControl)
			Me.MainControl = mainControl
		End Sub
#End Region

#Region "Commands"
		Private _addAttachmentValidatorCommand As RelayCommand
		Public ReadOnly Property AddAttachmentValidatorCommand As RelayCommand
			Get
				' Returns the cached command when the field is set; otherwise returns what
				' ProcessService.AssignCommand gives for the field and a new RelayCommand.
				Return If(_addAttachmentValidatorCommand, ProcessService.AssignCommand(_addAttachmentValidatorCommand, New RelayCommand(AddressOf AddAttachmentValidator)))
			End Get
		End Property

		Private Sub AddAttachmentValidator()
			Dim validator = SelectedNewAttachmentValidator
			' No kind chosen means nothing is added.
			If validator Is Nothing Then Return

			AttachmentValidators.Add(validator)
			' Selecting the added validator shows its editing controls at once.
			SelectedAttachmentValidator = validator
			' The added instance now belongs to the list, so fresh ones are offered for the next add.
			NewAttachmentValidators = New ObservableCollection(Of AttachmentValidatorBase)(Services.ConfigurationService.GetNewAttachmentValidateList())
			' Clearing the choice keeps a second add press from putting the same instance into the
			' list twice.
			SelectedNewAttachmentValidator = Nothing
		End Sub

		Private _removeAttachmentValidatorCommand As RelayCommand
		Public ReadOnly Property RemoveAttachmentValidatorCommand As RelayCommand
			Get
				Return If(_removeAttachmentValidatorCommand, ProcessService.AssignCommand(_removeAttachmentValidatorCommand, New RelayCommand(AddressOf RemoveAttachmentValidator)))
			End Get
		End Property

		Private Sub RemoveAttachmentValidator()
			' Without a selected validator there is nothing to remove.
			If SelectedAttachmentValidator Is Nothing Then Return

			AttachmentValidators.Remove(SelectedAttachmentValidator)
			' The first remaining validator is selected next, or Nothing when the list is empty.
			SelectedAttachmentValidator = AttachmentValidators.OfType(Of AttachmentValidatorBase)().FirstOrDefault()
		End Sub

		Private _moveAttachmentValidatorUpCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentValidatorUpCommand As RelayCommand
			Get
				' The explicit Of Object matches the list's element type, since the selected
				' validator is typed as AttachmentValidatorBase.
				Return If(_moveAttachmentValidatorUpCommand, ProcessService.AssignCommand(_moveAttachmentValidatorUpCommand, New RelayCommand(Sub() CollectionService.MoveUp(Of Object)(SelectedAttachmentValidator, AttachmentValidators))))
			End Get
		End Property

		Private _moveAttachmentValidatorDownCommand As RelayCommand
		Public ReadOnly Property MoveAttachmentValidatorDownCommand As RelayCommand
			Get
				Return If(_moveAttachmentValidatorDownCommand, ProcessService.AssignCommand(_moveAttachmentValidatorDownCommand, New RelayCommand(Sub() CollectionService.MoveDown(Of Object)(SelectedAttachmentValidator, AttachmentValidators))))
			End Get
		End Property
#End Region

	End Class
End Namespace
