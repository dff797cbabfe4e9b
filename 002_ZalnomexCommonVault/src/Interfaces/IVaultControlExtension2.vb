Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Interfaces
	''' <summary>
	''' A vault property control bound to one property of one entity. Each control has its own
	''' Initialize, with the arguments its kind of value needs.
	''' </summary>
	Public Interface IVaultControlExtension2
		Inherits IVaultControlExtension

		Property PropertyName As String
		Property Entity As IEntity
	End Interface
End Namespace
