Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor STL export.
	''' </summary>
	Public Class JobProcessorExportInventorStlConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The STL settings edited through bindings. This is a plain auto-property, so a new
		''' assignment sends no PropertyChanged notice.
		''' </summary>
		Public Property Configuration As JobProcessorExportInventorStl

	End Class
End Namespace
