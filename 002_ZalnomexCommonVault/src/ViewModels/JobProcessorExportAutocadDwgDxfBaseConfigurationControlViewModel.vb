Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the settings AutoCAD DWG and DXF exports share.
	''' </summary>
	Public Class JobProcessorExportAutocadDwgDxfBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportAutocadDwgDxfBase

	End Class
End Namespace
