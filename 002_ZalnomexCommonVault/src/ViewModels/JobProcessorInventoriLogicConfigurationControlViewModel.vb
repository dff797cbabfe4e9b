Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor iLogic job.
	''' </summary>
	Public Class JobProcessorInventoriLogicConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The iLogic job settings being edited. This is a plain auto-property, so assigning it
		''' raises no change notice.
		''' </summary>
		Public Property Configuration As JobProcessorInventoriLogic

	End Class
End Namespace
