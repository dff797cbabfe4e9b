Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor image export.
	''' </summary>
	Public Class JobProcessorExportInventorImageConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The image export settings being edited. It is assigned from outside and raises no notice
		''' when replaced.
		''' </summary>
		Public Property Configuration As JobProcessorExportInventorImage

	End Class
End Namespace
