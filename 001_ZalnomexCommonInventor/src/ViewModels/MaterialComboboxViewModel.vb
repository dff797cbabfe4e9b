' Holds the material choices for a material combobox as InventorAsset wrappers sorted by display
' name. It can preselect the material of a part document or of a virtual component occurrence. If
' that material is not in the list, its name is shown as read-only combobox text instead.
' SelectedAssetName links the selection to an asset name.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls

Namespace ViewModels
    Public Class MaterialComboboxViewModel
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' With this constructor MainControl stays Nothing, so the document overload of Initialize
        ''' must not be used.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub Initialize(assets As AssetsEnumerator)
            AddAssets(assets)
        End Sub
        ''' <summary>
        ''' The enumerator is copied into an array and passed to the IEnumerable overload, which
        ''' does the sorting and wrapping.
        ''' </summary>
        Public Sub AddAssets(assets As AssetsEnumerator)
            Dim assetList = New List(Of Asset)
            For Each item As Asset In assets
                assetList.Add(item)
            Next
            AddAssets(assetList.ToArray)
        End Sub
        ''' <summary>
        ''' Items are appended and never cleared, so each extra call adds the same assets again. A
        ''' Nothing argument adds nothing.
        ''' </summary>
        Public Sub AddAssets(assets As IEnumerable(Of Asset))
            If assets IsNot Nothing Then
                For Each item In assets.OrderBy(Function(x) x.DisplayName)
                    Me.Assets.Add(New InventorAsset(item))
                Next
            End If
        End Sub

        Public Sub New(mainControl As MaterialCombobox)
            Me.MainControl = mainControl
        End Sub
        ''' <summary>
        ''' The material list comes from the active material library. The document and occurrence
        ''' arguments decide only which material is preselected.
        ''' </summary>
        Public Sub Initialize(doc As PartDocument, componentOccurence As ComponentOccurrence)
            Dim documentMaterialCode As String
            Me.Document = doc
            Me.ComponentOccurence = componentOccurence
            AddAssets(InventorService.Instance.InventorApplication.ActiveMaterialLibrary.MaterialAssets)
            documentMaterialCode = String.Empty
            ' Select Case True takes the first case that holds, so a document wins over an
            ' occurrence. If both are Nothing, no material is selected.
            Select Case True
                Case doc IsNot Nothing
                    documentMaterialCode = doc.ComponentDefinition.Material.Name
                Case componentOccurence IsNot Nothing
                    ' The cast throws when the occurrence's definition is not a
                    ' VirtualComponentDefinition.
                    documentMaterialCode = CType(componentOccurence.Definition, VirtualComponentDefinition).Material.Name
            End Select
            If Not String.IsNullOrWhiteSpace(documentMaterialCode) Then
                ' For example, with material "Steel X" not in the library, the combobox shows
                ' "Steel X" as read-only text and SelectedAsset stays Nothing.
                If Not Me.Assets.Any(Function(x) x.AssetName = documentMaterialCode) Then
                    MainControl.AssetCombobox.IsEditable = True
                    MainControl.AssetCombobox.Text = documentMaterialCode
                    MainControl.AssetCombobox.IsReadOnly = True
                Else
                    SelectedAssetName = documentMaterialCode
                End If
            End If
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
#Region "Public Properties"
        Public Property Document As PartDocument
        Public Property ComponentOccurence As ComponentOccurrence
        Public Property MainControl As MaterialCombobox
        Public Property Assets As New ObservableCollection(Of InventorAsset)

        Public Property SelectedAsset As InventorAsset

        ''' <summary>
        ''' Returns Nothing when no asset is selected. Setting a name that matches no asset clears
        ''' the selection, because FirstOrDefault returns Nothing.
        ''' </summary>
        Public Property SelectedAssetName As String
            Get
                Return Me.SelectedAsset?.AssetName
            End Get
            Set(value As String)
                If String.Equals(SelectedAssetName, value) Then Return
                Me.SelectedAsset = Assets.FirstOrDefault(Function(x) x.AssetName = value)
            End Set
        End Property

#End Region
#End Region
    End Class
End Namespace
