Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an attachment delete job; its condition lists and extensions are edited by child controls.
	''' </summary>
	Public Class JobProcessorDeleteAttachmentConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorDeleteAttachment

	End Class
End Namespace
