' Holds one list value as text together with its property definition id and its bound and default
' flags.
Imports System.ComponentModel

Namespace Models
Public Class ListBindingPropertyValue
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property IsBound As Boolean
	Public Property IsDefault As Boolean
	Public Property PropertyValue As String
	Public Property PropertyDefinitionId As Long

	Public Sub New(propertyValue As Object, isBound As Boolean, isDefault As Boolean, propertyDefinitionId As Long)
		' A null value gives a Nothing PropertyValue instead of throwing.
		Me.PropertyValue = propertyValue?.ToString
		Me.IsBound = isBound
		Me.IsDefault = isDefault
		Me.PropertyDefinitionId = propertyDefinitionId

	End Sub

End Class
End Namespace
