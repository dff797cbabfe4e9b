' Wraps a NamingSchemeItemParentName model so that a configuration control can bind to it through
' the Configuration property.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	Public Class NamingSchemeItemParentNameConfigurationControlViewModel
		Implements INotifyPropertyChanged

#Region " Declarations "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As NamingSchemeItemParentName

#End Region

#Region " Constructors "

		''' <summary>
		''' This constructor leaves Configuration as Nothing until a model is assigned.
		''' </summary>
		Public Sub New()

		End Sub

		Public Sub New(model As NamingSchemeItemParentName)
			Configuration = model
		End Sub

#End Region

	End Class

End Namespace
