Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits a custom object pre-processor; its jobs for linked entities are edited by the job
	''' control.
	''' </summary>
	Public Class JobProcessorPreProcessorCustomObjectConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobProcessorPreProcessorCustomObjectConfigurationControl

		Public Property Configuration As JobProcessorPreProcessorCustomObject

		Public Sub New(mainControl As JobProcessorPreProcessorCustomObjectConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
