' Holds string keys for bill-of-materials properties as shared constants; a value can differ from
' its member name, as Quantity is "QTY" and FilePath contains a space.
Namespace Constants
Public Class BomPropertyNames
    Public Const Item As String = "Item"
    Public Const Quantity As String = "QTY"
    Public Const Merged As String = "Merged"
    Public Const Promoted As String = "Promoted"
    Public Const RolledUp As String = "RolledUp"
    Public Const TotalQuantity As String = "TotalQuantity"
    Public Const TotalQuantityOverridden As String = "TotalQuantityOverridden"
    Public Const Type As String = "Type"
    Public Const BomStructure As String = "BOMStructure"
    Public Const FilePath As String = "File Path"
End Class
End Namespace
