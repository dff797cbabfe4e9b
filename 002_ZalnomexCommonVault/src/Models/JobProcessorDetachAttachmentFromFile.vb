' Detach-attachments-from-file job, built with a fixed display name and job name.
Namespace Models
    Public Class JobProcessorDetachAttachmentFromFile
        Inherits JobProcessorDetachAttachmentFromItemFileBase

        Public Sub New()
            MyBase.New("Detach attachments from file", "DetachAttachmentsFromFile")
        End Sub
    End Class
End Namespace
