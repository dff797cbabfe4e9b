Imports System.ComponentModel
Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the plot settings AutoCAD PDF and DWF exports share.
	''' </summary>
	Public Class JobProcessorExportAutocadPdfDwfBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportAutocadPdfDwfBase

		Public ReadOnly Property PlotAreas As Array = [Enum].GetValues(GetType(AcPlotType))

	End Class
End Namespace
