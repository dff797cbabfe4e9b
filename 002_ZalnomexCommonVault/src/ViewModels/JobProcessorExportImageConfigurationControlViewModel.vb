Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the image size of an image export.
	''' </summary>
	Public Class JobProcessorExportImageConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportImage

	End Class
End Namespace
