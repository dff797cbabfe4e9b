' Holds one validation log entry: the Vault entity it concerns, a message, and the local time the
' entry was created. ToString renders the entry as a semicolon-separated line for export.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Utils

Namespace Models
	Public Class AttachmentValidatorFileLogItem
		Public Sub New(entity As IEntity, log As String)
			MyBase.New()
			Me.Entity = entity
			Me.Log = log
			Timestamp = DateTime.Now
		End Sub

		Public ReadOnly Property Entity As IEntity

		Public ReadOnly Property Log As String

		Public ReadOnly Property Timestamp As DateTime

		''' <summary>
		''' The result has the form "timestamp;entity full name;message". A Nothing entity leaves
		''' the middle field empty, giving two adjacent semicolons.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim entityFullName As String
			If Entity Is Nothing Then
				entityFullName = String.Empty
			Else
				entityFullName = Entity.ToVaultFullName()
			End If

			Return $"{Timestamp};{entityFullName};{Log}"
		End Function
	End Class
End Namespace
