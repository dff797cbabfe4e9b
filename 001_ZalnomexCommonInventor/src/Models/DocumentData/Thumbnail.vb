' Records a thumbnail file path and whether it is valid, invalid by default.
Namespace Models.DocumentData
    Public Class Thumbnail
        Public Property IsValid() As Boolean = False

        Public Property FullName() As String = String.Empty
    End Class
End Namespace
