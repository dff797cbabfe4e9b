Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor IGES export.
	''' </summary>
	Public Class JobProcessorExportInventorIgsConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The IGES settings edited through bindings. This is a plain auto-property, so a new
		''' assignment sends no PropertyChanged notice.
		''' </summary>
		Public Property Configuration As JobProcessorExportInventorIgs

	End Class
End Namespace
