' Holds bill-of-materials options. By default it uses a structured view numbered with "." over all
' levels, with no Vault data, no level of detail, and purchased parts kept.
Imports Zalnomex.Common.Inventor.Enums

Namespace Models
    Public Class BillOfMaterialConfiguration
        Public Property StructuredViewDelimiter As String = "."
        Public Property StructuredViewFirstLevelOnly As Boolean = False
        Public Property BomView As BomView = BomView.Structured
        Public Property IncludeVaultData As Boolean = False
        Public Property LevelOfDetail As String = String.Empty
        Public Property ExcludePurchasedComponents As Boolean = False
    End Class
End Namespace
