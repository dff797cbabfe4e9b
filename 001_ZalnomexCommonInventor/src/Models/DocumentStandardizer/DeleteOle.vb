' Names an OLE object and an OnlyIfMissing flag, defaulting to false.
Namespace Models.DocumentStandardizer
    Public Class DeleteOle
        Public Property Name() As String = "OLEObject.bmp"

        Public Property OnlyIfMissing() As Boolean = False
    End Class
End Namespace
