' Pairs an Inventor asset library with its display name, read once at construction.
Imports Inventor

Namespace Models
    Public Class InventorAssetLibrary
        Public Property AssetLibraryName() As String

        Public Property AssetLibrary() As AssetLibrary

        Public Sub New(ByVal asset As AssetLibrary)
            AssetLibraryName = asset.DisplayName
            AssetLibrary = asset
        End Sub
    End Class
End Namespace
