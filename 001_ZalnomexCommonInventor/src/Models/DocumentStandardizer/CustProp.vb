' Holds a custom property name and value pair, both empty by default.
Namespace Models.DocumentStandardizer
Public Class CustProp
    Public Property Name() As String = String.Empty

    Public Property Value() As String = String.Empty
End Class
End Namespace
