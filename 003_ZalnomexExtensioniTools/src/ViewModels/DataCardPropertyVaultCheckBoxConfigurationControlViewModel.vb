' Holds one DataCardPropertyVaultCheckBox model for a bound view and raises PropertyChanged only
' when Configuration is given a model that Object.Equals does not consider equal to the current
' one.
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models


Namespace ViewModels
Public Class DataCardPropertyVaultCheckBoxConfigurationControlViewModel
	Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler _
         Implements INotifyPropertyChanged.PropertyChanged

	Public Property Configuration As DataCardPropertyVaultCheckBox
		Get
			Return _Configuration
		End Get
		Set(ByVal value As DataCardPropertyVaultCheckBox)
			If Equals(_Configuration, value) Then
				Return
			End If
			_Configuration = value
			OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
		End Set
    End Property

	Private _Configuration As DataCardPropertyVaultCheckBox

	Public Sub New()
	End Sub

	''' <summary>
	''' Goes through the setter, yet no handler can be attached during construction, so its event
	''' reaches nobody.
	''' </summary>
	Public Sub New(ByVal model As DataCardPropertyVaultCheckBox)
		Configuration = model
	End Sub

	Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
		RaiseEvent PropertyChanged(Me, eventArgs)
	End Sub

End Class
End Namespace
