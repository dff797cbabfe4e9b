' Holds the names of the file and misplaced-file attachment validator configurations as constants.
Namespace Constants
Public Class AttachmentValidatorConfigurationNames
    Public Const AttachmentValidatorFile As String = "AttachmentValidatorFile"
    Public Const AttachmentValidatorFileMisplaced As String = "AttachmentValidatorFileMisplaced"
End Class
End Namespace
