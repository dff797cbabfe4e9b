' Pairs an Inventor asset with its display name, read once at construction.
Imports Inventor

Namespace Models
    Public Class InventorAsset
        Public Property AssetName() As String

        Public Property Asset() As Asset

        Public Sub New(ByVal sourceAsset As Asset)
            AssetName = sourceAsset.DisplayName
            Asset = sourceAsset
        End Sub
    End Class
End Namespace
