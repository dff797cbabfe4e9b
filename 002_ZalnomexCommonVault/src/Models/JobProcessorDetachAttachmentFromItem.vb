' Configures the detach-attachments-from-item job by passing its configuration and job names to
' the base.
Namespace Models
Public Class JobProcessorDetachAttachmentFromItem
    Inherits JobProcessorDetachAttachmentFromItemFileBase

    Public Sub New()
        MyBase.New("Detach attachments from item", "DetachAttachmentsFromItem")
    End Sub
End Class
End Namespace
