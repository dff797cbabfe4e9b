Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the lifecycle, category and revision an item update sets.
	''' </summary>
	Public Class JobProcessorItemUpdateDefinitionConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The control that owns this view model, passed in at construction so code here can reach
		''' its parts.
		''' </summary>
		Public Property MainControl As JobProcessorItemUpdateDefinitionConfigurationControl

		''' <summary>
		''' The item update definition being edited. Unlike the pre-processor view model, assigning
		''' it passes nothing on to child controls and sends no change notice.
		''' </summary>
		Public Property Configuration As JobProcessorItemUpdateDefinition

		Public Sub New(mainControl As JobProcessorItemUpdateDefinitionConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
