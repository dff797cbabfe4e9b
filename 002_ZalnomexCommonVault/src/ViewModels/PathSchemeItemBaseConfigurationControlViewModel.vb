Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the settings every path scheme item shares.
	''' </summary>
	Public Class PathSchemeItemBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody raises this from the woven Configuration setter.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As PathSchemeItemBase

		''' <summary>
		''' Configuration stays Nothing until it is assigned.
		''' </summary>
		Public Sub New(mainControl As PathSchemeItemBaseConfigurationControl)
		End Sub

	End Class

End Namespace
