Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the fixed text of a static path scheme item.
	''' </summary>
	Public Class PathSchemeItemStaticConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As PathSchemeItemStatic

		''' <summary>
		''' Configuration stays Nothing until it is assigned.
		''' </summary>
		Public Sub New()
		End Sub

	End Class

End Namespace
