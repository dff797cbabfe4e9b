' Holds one log entry for an attachment check: the checked entity, a message, the local time the
' entry was created and the entity's Vault full name, and formats them as one semicolon-separated
' line.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Utils

Namespace Models
Public Class AttachmentValidatorFileLogItem
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Public Property Entity As IEntity
    Public Property [Date] As Date
	Public Property EntityFullName As String
	Public Property Message As String
    Public Property Job As Job

	Public Sub New(entity As IEntity, message As String)

		Me.Message = message
        [Date] = Date.Now()
        Job = Job
        Me.Entity = entity
        ' Without an entity, EntityFullName stays Nothing and the line starts with an empty field.
        If Me.Entity IsNot Nothing Then
			EntityFullName = Me.Entity.ToFileIteration.ToVaultFullName
		End If

	End Sub

	Public Overrides Function toString() As String

		' For example, name "$/A/b.ipt" and message "missing" give "$/A/b.ipt;<date
		' text>;missing", where the date text follows the current culture.
		Return $"{EntityFullName};{[Date].toString};{Message}"

	End Function

End Class
End Namespace
