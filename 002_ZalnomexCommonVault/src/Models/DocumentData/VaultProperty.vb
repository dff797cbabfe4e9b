' Holds one property as a name/value pair, both defaulting to empty strings.
Namespace Models.DocumentData
    Public Class VaultProperty

        Property Name As String = String.Empty
        Property Value As String = String.Empty

    End Class
End Namespace
