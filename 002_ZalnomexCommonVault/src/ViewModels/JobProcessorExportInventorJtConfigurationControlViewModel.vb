Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor JT export.
	''' </summary>
	Public Class JobProcessorExportInventorJtConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportInventorJt

		Public ReadOnly Property OutputFileTypes As Array = [Enum].GetValues(GetType(JtExportOutput))

		Public ReadOnly Property XTBreps As Array = [Enum].GetValues(GetType(JtExportBredType))

	End Class
End Namespace
