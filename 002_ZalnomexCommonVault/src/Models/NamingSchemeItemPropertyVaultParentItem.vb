' Naming scheme item that reads a chosen Vault property definition, labelled as coming from the
' parent item. Clone carries over both the definition and the display name.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class NamingSchemeItemPropertyVaultParentItem
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemPropertyVaultParentItem", "Vault property parent item")

	End Sub

	Public Property PropertyDefinition As PropDef
		Get

			Return _PropertyDefinition
		End Get
		Set(value As PropDef)
			' Setting the same definition again returns early, so NotifyPropertyChanged fires only
			' on a real change.
			If Object.Equals(_PropertyDefinition, value) Then Return
			_PropertyDefinition = Value
			NotifyPropertyChanged

		End Set
	End Property
	Private _PropertyDefinition As Autodesk.Connectivity.WebServices.PropDef

	Public Function Clone() As NamingSchemeItemPropertyVaultParentItem

		Return New NamingSchemeItemPropertyVaultParentItem With {.PropertyDefinition = Me.PropertyDefinition, .DisplayName = DisplayName}

	End Function

End Class
End Namespace
