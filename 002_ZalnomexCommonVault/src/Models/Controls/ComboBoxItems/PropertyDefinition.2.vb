' Adapts a Vault property definition into a combo box item that shows the value's DispName; a
' web-service PropDef is first wrapped in the framework definition type.
Imports Zalnomex.Extension.VaultExtension

Namespace Models.Controls.ComboBoxItems
Public Class PropertyDefinition : Inherits ComboBoxItem

	Public ReadOnly Property DisplayName As String
		Get
			Return MyBase.Value.DispName
		End Get
	End Property

	Public Sub New(ByVal Value As VDF.Vault.Currency.Properties.PropertyDefinition)
		MyBase.New(Value)
	End Sub

	Public Sub New(ByVal Value As Autodesk.Connectivity.WebServices.PropDef)
		Me.New(New VDF.Vault.Currency.Properties.PropertyDefinition(Value))
	End Sub
End Class


End Namespace
