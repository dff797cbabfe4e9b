Namespace Models
	''' <summary>
	''' Handler of an attachment-state cell: whether the attachment's state and revision are checked
	''' against its parent's. The flags are set again on every load of the browser.
	''' </summary>
	Public MustInherit Class HotCellHandlerAttachmentStateBase

		Public Property ValidateState As Boolean

		Public Property ValidateRevision As Boolean

		Protected Sub New()
		End Sub

		Protected Sub New(validateState As Boolean, validateRevision As Boolean)
			Me.ValidateState = validateState
			Me.ValidateRevision = validateRevision
		End Sub

	End Class
End Namespace
