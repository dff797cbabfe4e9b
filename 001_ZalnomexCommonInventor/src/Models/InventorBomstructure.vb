' Wraps a BOM structure value with a display name and icon, both looked up from
' Constants.BomStructureNames at construction. This lets each BOM structure option carry its own
' label and image.
Imports Inventor
Imports System.Windows

Namespace Models
    Public Class InventorBomstructure
        Public Property BomStructureName() As String

        Public Property Icon() As System.Windows.Media.Imaging.BitmapImage

        Public Property BomStructure() As BOMStructureEnum

        Public Sub New(bomStructureValue As BOMStructureEnum)
            Me.BomStructure = bomStructureValue
            Me.BomStructureName = Constants.BomStructureNames.ToDisplayName(bomStructureValue)
            Me.Icon = Constants.BomStructureNames.ToIcon(bomStructureValue)
        End Sub
    End Class
End Namespace
