' Wraps one DataCardPropertyBase model so a bound view is told, through PropertyChanged, whenever
' the whole model is swapped for another; changes made inside the model itself raise nothing here.
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models


Namespace ViewModels
Public Class DataCardPropertyBaseConfigurationControlViewModel
	Implements INotifyPropertyChanged
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property Configuration As DataCardPropertyBase
		Get
			Return _Configuration
		End Get
		Set(ByVal value As DataCardPropertyBase)
			' Object.Equals treats two Nothing values as equal, so clearing an already empty
			' configuration raises no event.
			If Equals(_Configuration, value) Then
				Return
			End If
			_Configuration = value
			OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
		End Set
    End Property

	Private _Configuration As DataCardPropertyBase

	Public Sub New()
	End Sub

	Public Sub New(ByVal model As DataCardPropertyBase)
		Configuration = model
	End Sub

	Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
		RaiseEvent PropertyChanged(Me, eventArgs)
	End Sub

End Class
End Namespace
