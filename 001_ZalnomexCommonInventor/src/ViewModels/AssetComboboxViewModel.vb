' Holds the appearance assets offered by one combo box as InventorAsset wrappers, sorted by
' display name, and lets callers select one by asset name. Assets are only ever appended, so
' initializing again adds to the existing entries rather than replacing them.
Imports System.ComponentModel
Imports Inventor
Imports PropertyChanged
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.ViewModels

Namespace ViewModels
    Public Class AssetComboboxViewModel
        Implements INotifyPropertyChanged

        Public Sub New()
            Assets = New ObjectModel.ObservableCollection(Of InventorAsset)
        End Sub

        Public Sub Initialize(assets As AssetsEnumerator)
            AddAssets(assets)
        End Sub

        ''' <summary>
        ''' The COM enumerator is first copied into a list so that the IEnumerable overload can sort
        ''' it with LINQ.
        ''' </summary>
        Public Sub AddAssets(assets As AssetsEnumerator)
            Dim assetList As New List(Of Asset)
            For Each tmpAsset As Asset In assets
                assetList.Add(tmpAsset)
            Next

            AddAssets(assetList.ToArray)
        End Sub

        Public Sub AddAssets(assets As IEnumerable(Of Asset))
            If assets Is Nothing Then Return
            For Each tmpAsset As Asset In assets.OrderBy(Function(x) x.DisplayName)
                Me.Assets.Add(New InventorAsset(tmpAsset))
            Next
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Assets As ObjectModel.ObservableCollection(Of InventorAsset)

        ''' <summary>
        ''' If no asset's AssetName equals the value, SelectedAsset becomes Nothing instead of
        ''' throwing.
        ''' </summary>
        Public WriteOnly Property SelectedAssetName As String
            Set(value As String)
                SelectedAsset = Assets.FirstOrDefault(Function(x) x.AssetName = value)
            End Set
        End Property

        Public Property SelectedAsset As InventorAsset

    End Class
End Namespace
