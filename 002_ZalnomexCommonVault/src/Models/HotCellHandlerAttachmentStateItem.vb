Namespace Models
	''' <summary>
	''' Attachment-state cell handler of a browser that lists items.
	''' </summary>
	Public Class HotCellHandlerAttachmentStateItem
		Inherits HotCellHandlerAttachmentStateBase

		Public Sub New()
		End Sub

		Public Sub New(validateState As Boolean, validateRevision As Boolean)
			MyBase.New(validateState, validateRevision)
		End Sub

	End Class
End Namespace
