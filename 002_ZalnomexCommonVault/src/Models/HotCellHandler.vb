Namespace Models
	''' <summary>
	''' A handler for the cells of one browser column, the column named by the property
	''' definition's system name.
	''' </summary>
	Public Class HotCellHandler

		Public Property PropertyDefinitionSystemName As String

		Public Property Handler As HotCellHandlerAttachmentStateBase

		Public Sub New(propertyDefinitionSystemName As String, handler As HotCellHandlerAttachmentStateBase)
			Me.PropertyDefinitionSystemName = propertyDefinitionSystemName
			Me.Handler = handler
		End Sub

	End Class
End Namespace
