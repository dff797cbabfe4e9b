' File uses filter; the display-name constructor defaults the base name to "UsesFilterFile", while
' the two-argument constructor passes a custom name through.
Namespace Models
Public Class UsesFilterFile
    Inherits UsesFilterBase

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("UsesFilterFile", displayName)
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name, displayName)
    End Sub
#End Region
End Class
End Namespace
