Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor DWF export.
	''' </summary>
	Public Class JobProcessorExportInventorDwfConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportInventorDwf

		''' <summary>
		''' Values of Inventor's DWFPublishModeEnum, taken once at construction. Unlike the JT
		''' lists, Enum.GetValues is used here without removing duplicate values.
		''' </summary>
		Public ReadOnly Property PublishModes As Array = [Enum].GetValues(GetType(DWFPublishModeEnum))

	End Class
End Namespace
