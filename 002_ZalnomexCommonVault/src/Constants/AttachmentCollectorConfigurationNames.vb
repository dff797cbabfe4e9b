' Holds the string names of attachment collector configurations as compile-time constants.
Namespace Constants
Public Class AttachmentCollectorConfigurationNames
    Public Const AttachmentCollectorBase As String = "AttachmentCollectorBase"
    Public Const AttachmentCollectorPdf As String = "AttachmentCollectorPdf"
End Class
End Namespace
