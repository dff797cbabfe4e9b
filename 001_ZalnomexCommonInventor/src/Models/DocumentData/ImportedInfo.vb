' Records whether a document was imported, when, where it came from, and the files it went into.
' By default it reads as not imported.
Namespace Models.DocumentData
    Public Class ImportedInfo
        Public Sub New()

        End Sub

        Public Property Imported As Boolean = False
        Public Property ImportDate As String
        Public Property ImportedFrom As String = String.Empty
        Public Property ImportedTos As New List(Of ImportedTo)
    End Class

    Public Class ImportedTo
        Public Property FullFileName As String = String.Empty
    End Class
End Namespace
