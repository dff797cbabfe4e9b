' Names an OLE reference and whether it exists, starting empty and false.
Namespace Models.DocumentData
    Public Class OleReference
        Public Property Name As String = String.Empty
        Public Property Exists As Boolean = False
    End Class
End Namespace
