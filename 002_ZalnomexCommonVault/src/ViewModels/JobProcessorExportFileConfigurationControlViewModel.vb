Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits which version of the file an export takes.
	''' </summary>
	Public Class JobProcessorExportFileConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportFileBase

		''' <summary>
		''' Values of the Vault client's VersionGatheringOption enum, read once when the view model
		''' is created. They are the choices for which file version the export reads.
		''' </summary>
		Public ReadOnly Property VersionGatheringOptions As Array = [Enum].GetValues(GetType(VersionGatheringOption))

	End Class
End Namespace
