' Wraps an iToolsExtensionBase model as a bindable view model and exposes it through
' Configuration.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

Public Class iToolsExtensionBaseConfigurationControlViewModel
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Leaves Configuration as Nothing until a caller assigns it.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(ByVal model As iToolsExtensionBase)
		Me.Configuration = model
	End Sub

	Public Property Configuration As iToolsExtensionBase


End Class
End Namespace
