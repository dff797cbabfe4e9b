' Pairs one source list value with an observable collection of target values for data binding.
' PropertyChanged is raised only when either property is given a different object; adding or
' removing targets inside the collection raises nothing here.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models
Public Class ListBindingItem
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property SourceValue As ListBindingPropertyValue
		Get

			Return _SourceValue
		End Get
		Set(value As ListBindingPropertyValue)
			' ListBindingPropertyValue does not override Equals, so this is a reference check and
			' an equal but separate value still notifies.
			If Object.Equals(_SourceValue, value) Then Return
			_SourceValue = value
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SourceValue)))

		End Set
	End Property
	Private _SourceValue As ListBindingPropertyValue

	Public Property TargetValues As ObservableCollection(Of ListBindingPropertyValue)
		Get

			Return _TargetValues
		End Get
		Set(value As ObservableCollection(Of ListBindingPropertyValue))
			If Object.Equals(TargetValues, value) Then Return
			_TargetValues = Value
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(TargetValues)))

		End Set
	End Property
	''' <summary>
	''' Targets start as an empty collection, so the getter returns Nothing only after Nothing is
	''' assigned.
	''' </summary>
	Private _TargetValues As New ObservableCollection(Of ListBindingPropertyValue)

	Public Sub New()

	End Sub

	''' <summary>
	''' The isSelected argument becomes the value's IsBound flag.
	''' </summary>
	Public Sub New(vaultPropertyDefintionId As Long, isSelected As Boolean, isDefault As Boolean, sourceValue As Object)

		Me.SourceValue = New ListBindingPropertyValue(sourceValue, isSelected, isDefault, vaultPropertyDefintionId)

	End Sub

End Class
End Namespace
