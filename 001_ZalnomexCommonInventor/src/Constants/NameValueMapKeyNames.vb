' Holds the fixed string keys for options given in a name-value map when opening a document.
Namespace Constants

    Public Class NameValueMapKeyNames

        Public Const OpenDocumentExpressModeBehavior As String = "ExpressModeBehavior"

        Public Const OpenDocumentOpenFull As String = "OpenFull"
        Public Const OpenDocumentFastOpen As String = "FastOpen"

    End Class

End Namespace
