' Item uses filter with no extra settings; its display-name constructor fixes the name
' "UsesFilterItem".
Namespace Models
Public Class UsesFilterItem
    Inherits UsesFilterBase


#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(displayName As String)
        MyBase.New("UsesFilterItem", displayName)
    End Sub
#End Region
End Class
End Namespace
