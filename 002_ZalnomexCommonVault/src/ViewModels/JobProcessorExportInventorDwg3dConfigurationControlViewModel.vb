Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Inventor 3D DWG export.
	''' </summary>
	Public Class JobProcessorExportInventorDwg3dConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The settings edited through bindings. They are set from outside after construction, and
		''' assigning them raises no change notice.
		''' </summary>
		Public Property Configuration As JobProcessorExportInventorDwg3d

	End Class
End Namespace
