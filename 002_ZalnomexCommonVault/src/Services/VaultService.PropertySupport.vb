Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Enums

Namespace Services
	Partial Public Class VaultService

		''' <summary>
		''' Handler of OnVaultConnetionChanged: the connection event and whether it was a log-in or
		''' a log-out.
		''' </summary>
		Public Delegate Sub OnVaultConnetionChangedEventHandler(sender As Object, e As ConnectionEventArgs, connectionState As VaultConnectionChange)

		''' <summary>
		''' Whether the definition is one of the property definitions of the entity's class, so a
		''' value of it can be set on the entity.
		''' </summary>
		Public Function PropertyDefinitionSupportedByEntity(propertyDefinition As PropDef, entity As IEntity) As Boolean
			Return Me(entity.EntityClass.ServerId).Any(Function(x) x.Id = propertyDefinition.Id)
		End Function

	End Class
End Namespace
