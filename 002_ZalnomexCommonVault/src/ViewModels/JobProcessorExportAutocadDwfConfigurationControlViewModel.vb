Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an AutoCAD DWF export; its plot settings are edited by the PDF/DWF base control.
	''' </summary>
	Public Class JobProcessorExportAutocadDwfConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportAutocadDwf

	End Class
End Namespace
