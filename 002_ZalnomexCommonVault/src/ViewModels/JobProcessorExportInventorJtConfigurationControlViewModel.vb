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

		''' <summary>
		''' Each value once: the enum also has other names for the same values.
		''' </summary>
		Public ReadOnly Property OutputFileTypes As Array = [Enum].GetValues(GetType(JtExportOutput)).Cast(Of JtExportOutput)().Distinct().ToArray()

		Public ReadOnly Property XTBreps As Array = [Enum].GetValues(GetType(JtExportBredType)).Cast(Of JtExportBredType)().Distinct().ToArray()

	End Class
End Namespace
