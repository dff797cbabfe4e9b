' Turns Inventor BOM structure enum values into display text and 16-pixel icons, each through its
' own Select Case over the enum. Display names reuse the string constants declared alongside, so
' changing a constant's value changes the text returned.
Imports System.Windows.Media.Imaging
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Utils

Namespace Constants
Public Class BomStructureNames
    ''' <summary>
    ''' Bracketed because Default is a Visual Basic keyword.
    ''' </summary>
    Public Const [Default] As String = "Default"
    Public Const Inseparable As String = "Inseparable"
    Public Const Normal As String = "Normal"
    Public Const Phantom As String = "Phantom"
    Public Const Purchased As String = "Purchased"
    Public Const Reference As String = "Reference"
    Public Const Varies As String = "Varies"

    ''' <summary>
    ''' Covers all seven named structures; any other enum value falls through to Nothing, so callers
    ''' must allow a null name.
    ''' </summary>
    Public Shared Function ToDisplayName(bomStructure As Global.Inventor.BOMStructureEnum) As String
        Select Case bomStructure
            Case Global.Inventor.BOMStructureEnum.kDefaultBOMStructure : Return [Default]
            Case Global.Inventor.BOMStructureEnum.kInseparableBOMStructure : Return Inseparable
            Case Global.Inventor.BOMStructureEnum.kNormalBOMStructure : Return Normal
            Case Global.Inventor.BOMStructureEnum.kPhantomBOMStructure : Return Phantom
            Case Global.Inventor.BOMStructureEnum.kPurchasedBOMStructure : Return Purchased
            Case Global.Inventor.BOMStructureEnum.kReferenceBOMStructure : Return Reference
            Case Global.Inventor.BOMStructureEnum.kVariesBOMStructure : Return Varies
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Only five structures have icons: Default and Varies, like any unlisted value, return
    ''' Nothing, so code that shows the image must handle null. Each icon resource goes through the
    ''' ToBitmapImage extension.
    ''' </summary>
    Public Shared Function ToIcon(bomStructure As Global.Inventor.BOMStructureEnum) As System.Windows.Media.Imaging.BitmapImage
        Select Case bomStructure
            Case Global.Inventor.BOMStructureEnum.kInseparableBOMStructure
                Return (Icons.Bom_Inseparable_16x16).ToBitmapImage
            Case Global.Inventor.BOMStructureEnum.kNormalBOMStructure
                Return (Icons.Bom_Normal_16x16).ToBitmapImage
            Case Global.Inventor.BOMStructureEnum.kPhantomBOMStructure
                Return (Icons.Bom_Phantom_16x16).ToBitmapImage
            Case Global.Inventor.BOMStructureEnum.kPurchasedBOMStructure
                Return (Icons.Bom_Purchased_16x16).ToBitmapImage
            Case Global.Inventor.BOMStructureEnum.kReferenceBOMStructure
                Return (Icons.Bom_Reference_16x16).ToBitmapImage
        End Select
        Return Nothing
    End Function
End Class
End Namespace
