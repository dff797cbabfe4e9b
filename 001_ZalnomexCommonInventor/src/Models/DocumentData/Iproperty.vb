' A name and value tagged with a group, with every field starting empty rather than Nothing.
Namespace Models.DocumentData
    Public Class Iproperty
        Public Property Name As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property [Group] As String = String.Empty
    End Class
End Namespace
