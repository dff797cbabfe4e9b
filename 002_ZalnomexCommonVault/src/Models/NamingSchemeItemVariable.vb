' Naming scheme item whose value is chosen by a NamingSchemeItemVariableType. Clone creates a new
' item with the same type and display name.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class NamingSchemeItemVariable
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemVariable", "Variable")

	End Sub

	Public Property VariableType As NamingSchemeItemVariableType
		Get

			Return _VariableType
		End Get
		Set(value As NamingSchemeItemVariableType)
			' Until assigned, the type holds the enum's zero value. Assigning that same value
			' first therefore raises no notification.
			If _VariableType = Value Then Return
			_VariableType = Value
			NotifyPropertyChanged

		End Set
	End Property
	Private _VariableType As NamingSchemeItemVariableType

	Public Function Clone() As NamingSchemeItemVariable

		Return New NamingSchemeItemVariable With {.VariableType = Me.VariableType, .DisplayName = DisplayName}

	End Function

End Class
End Namespace
