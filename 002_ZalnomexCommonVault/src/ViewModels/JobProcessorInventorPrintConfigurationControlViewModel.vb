Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor print job.
	''' </summary>
	Public Class JobProcessorInventorPrintConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The print job settings edited through bindings. Replacing them sends no PropertyChanged
		''' notice.
		''' </summary>
		Public Property Configuration As JobProcessorInventorPrint

	End Class
End Namespace
