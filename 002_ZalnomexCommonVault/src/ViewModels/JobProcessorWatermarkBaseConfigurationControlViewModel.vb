Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the watermark of a watermark job.
	''' </summary>
	Public Class JobProcessorWatermarkBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorWatermarkBase

	End Class
End Namespace
