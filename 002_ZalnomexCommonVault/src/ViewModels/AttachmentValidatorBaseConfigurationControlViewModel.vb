Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the settings every attachment validator has: parent conditions, required attachment
	''' extensions, the jobs queued when an attachment is missing, state and revision checks.
	''' </summary>
	Public Class AttachmentValidatorBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As AttachmentValidatorBaseConfigurationControl

		Private _configuration As AttachmentValidatorBase
		''' <summary>
		''' The child controls are handed the validator's own collections, so their edits change
		''' it directly.
		''' </summary>
		Public Property Configuration As AttachmentValidatorBase
			Get
				Return _configuration
			End Get
			Set(value As AttachmentValidatorBase)
				' The value is stored before the Nothing check, so after Nothing is set both
				' extension commands return at once.
				_configuration = value
				If value Is Nothing Then Return
				MainControl.ParentConditionListConfigurationControl.ViewModel.ConditionLists = value.ParentConditionLists
				' Adding condition lists is enabled every time a validator is loaded; nothing in
				' this class turns it off again.
				MainControl.ParentConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				MainControl.JobConfigurationControl.ViewModel.Jobs = value.Jobs
			End Set
		End Property

		''' <summary>
		''' Extension picked in the list; removal does nothing while it is Nothing.
		''' </summary>
		Public Property SelectedAttachmentExtension As Models.Extension

		Public Sub New(mainControl As AttachmentValidatorBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _addAttachmentExtensionCommand As RelayCommand
		Public ReadOnly Property AddAttachmentExtensionCommand As RelayCommand
			Get
				' Returns the cached command when the field is set; otherwise returns what
				' ProcessService.AssignCommand gives for the field and a new RelayCommand.
				Return If(_addAttachmentExtensionCommand, ProcessService.AssignCommand(_addAttachmentExtensionCommand, New RelayCommand(AddressOf AddAttachmentExtension)))
			End Get
		End Property

		Private Sub AddAttachmentExtension()
			' With no validator loaded there is nowhere to add an extension.
			If Configuration Is Nothing Then Return

			Dim answer = DialogService.GetStringFromUser("Enter extension", Nothing)
			' Only an OK answer adds an extension; it starts checked and uses the input as typed,
			' with no test for an existing one.
			If answer.result = DialogResult.OK Then Configuration.AttachmentExtensions.Add(New Models.Extension(answer.input) With {.IsChecked = True})
		End Sub

		Private _removeAttachmentExtensionCommand As RelayCommand
		Public ReadOnly Property RemoveAttachmentExtensionCommand As RelayCommand
			Get
				Return If(_removeAttachmentExtensionCommand, ProcessService.AssignCommand(_removeAttachmentExtensionCommand, New RelayCommand(AddressOf RemoveAttachmentExtension)))
			End Get
		End Property

		Private Sub RemoveAttachmentExtension()
			If Configuration Is Nothing OrElse SelectedAttachmentExtension Is Nothing Then Return

			Configuration.AttachmentExtensions.Remove(SelectedAttachmentExtension)
		End Sub

	End Class
End Namespace
