' Holds BOM item property names. Row Order contains a space, while UnitSize does not.
Namespace Constants
Public Class PropertyNamesItemBom
    Public Const Quantity As String = "Quantity"
    Public Const RowOrder As String = "Row Order"
    Public Const Units As String = "Units"
    Public Const UnitSize As String = "UnitSize"

End Class
End Namespace
