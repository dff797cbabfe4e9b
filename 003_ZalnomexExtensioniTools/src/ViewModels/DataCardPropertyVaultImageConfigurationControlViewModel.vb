' Holds one DataCardPropertyVaultImage model for a configuration control. The model comes from the
' constructor or from a later assignment to Configuration, and both paths go through one setter.
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
	Public Class DataCardPropertyVaultImageConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Property Configuration As DataCardPropertyVaultImage
			Get
				Return _Configuration
			End Get
			Set(value As DataCardPropertyVaultImage)
				' The shared Object.Equals treats two Nothing values as equal and otherwise defers
				' to the model's Equals. A match leaves the stored value untouched.
				If Equals(_Configuration, value) Then
					Return
				End If

				_Configuration = value
			End Set
		End Property
		Private _Configuration As DataCardPropertyVaultImage

#Region " Constructor "
		Public Sub New()

		End Sub
		Public Sub New(model As DataCardPropertyVaultImage)

			Configuration = model
		End Sub
#End Region

#Region " Events "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

	End Class
End Namespace
