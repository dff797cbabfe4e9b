Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
	''' <summary>
	''' An entity and the queued jobs that refer to it, in queue order.
	''' </summary>
	Public Class EntityJobRelation

		Public Property Entity As IEntity

		Public Property Jobs As New List(Of JobInformation)

		Public Sub New(entity As IEntity)
			Me.Entity = entity
		End Sub

	End Class
End Namespace
