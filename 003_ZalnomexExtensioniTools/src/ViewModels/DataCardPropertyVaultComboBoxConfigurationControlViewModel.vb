' Holds one DataCardPropertyVaultComboBox model for a bound view; replacing it through
' Configuration notifies listeners, while edits inside the model raise nothing here.
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
Public Class DataCardPropertyVaultComboBoxConfigurationControlViewModel
    Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property Configuration As DataCardPropertyVaultComboBox
		Get
			Return _Configuration
		End Get
		Set(ByVal value As DataCardPropertyVaultComboBox)
			If Equals(_Configuration, value) Then
				Return
			End If
			_Configuration = value
			OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
		End Set
	End Property

	Private _Configuration As DataCardPropertyVaultComboBox

	''' <summary>
	''' Leaves Configuration as Nothing until a caller assigns a model.
	''' </summary>
	Public Sub New()
	End Sub

	Public Sub New(ByVal model As DataCardPropertyVaultComboBox)
		Configuration = model
	End Sub

	''' <summary>
	''' Protected, so derived view models can raise the event; the sender is always this instance.
	''' </summary>
	Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
		RaiseEvent PropertyChanged(Me, eventArgs)
	End Sub

End Class
End Namespace
