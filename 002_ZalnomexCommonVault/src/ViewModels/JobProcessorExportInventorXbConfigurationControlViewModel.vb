Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor Parasolid binary export.
	''' </summary>
	Public Class JobProcessorExportInventorXbConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The Parasolid binary export settings being edited. It is assigned from outside and
		''' raises no notice when replaced.
		''' </summary>
		Public Property Configuration As JobProcessorExportInventorXb

	End Class
End Namespace
