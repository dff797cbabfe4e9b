Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the settings every AutoCAD export has.
	''' </summary>
	Public Class JobProcessorExportAutocadBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportAutocadBase

	End Class
End Namespace
