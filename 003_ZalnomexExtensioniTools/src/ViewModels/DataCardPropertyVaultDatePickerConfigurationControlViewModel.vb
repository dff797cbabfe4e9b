' Holds one DataCardPropertyVaultDatePicker model for a configuration control. The model is passed
' to the constructor or set later through Configuration, and both paths go through the same
' setter.
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
	Public Class DataCardPropertyVaultDatePickerConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Property Configuration As DataCardPropertyVaultDatePicker
			Get
				Return _Configuration
			End Get
			Set(value As DataCardPropertyVaultDatePicker)
				' With two arguments, Equals is the shared Object.Equals, so two Nothing values
				' count as equal; otherwise the model's own Equals decides, and a match returns
				' early.
				If Equals(_Configuration, value) Then
					Return
				End If

				_Configuration = value
			End Set
		End Property
		Private _Configuration As DataCardPropertyVaultDatePicker

#Region " Constructor "
		Public Sub New()

		End Sub
		Public Sub New(model As DataCardPropertyVaultDatePicker)

			Configuration = model
		End Sub
#End Region

#Region " Events "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

	End Class
End Namespace
