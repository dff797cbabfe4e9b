Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor 3D PDF export.
	''' </summary>
	Public Class JobProcessorExportInventorPdf3dConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportInventorPdf3d

		''' <summary>
		''' Values of Inventor's AccuracyEnum, offered as the visualization quality choices. They
		''' are read once at construction, in the order Enum.GetValues returns them, sorted by their
		''' underlying numbers.
		''' </summary>
		Public ReadOnly Property VisualizationQualities As Array = [Enum].GetValues(GetType(AccuracyEnum))

	End Class
End Namespace
