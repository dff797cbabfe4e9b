' Holds the asset libraries offered by a combo box as InventorAssetLibrary wrappers, sorted by
' display name. It exposes the selection both as an object and by display name, and the two stay
' in step through a linked change notification.
Imports System.ComponentModel
Imports Inventor
Imports PropertyChanged
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.Views.Controls

Namespace ViewModels
    Public Class AssetLibraryComboboxViewModel
        Implements INotifyPropertyChanged

        Public Sub New()
            AssetLibraries = New ObjectModel.ObservableCollection(Of InventorAssetLibrary)
        End Sub

        ''' <summary>
        ''' The combo box argument is not used. After loading, the first sorted library is selected,
        ''' or Nothing when the input is empty or Nothing.
        ''' </summary>
        Public Sub Initialize(inventorAssetLibraryCombobox As AssetLibraryCombobox, assetLibraries As IEnumerable(Of AssetLibrary))
            AddAssetLibraries(assetLibraries)
            SelectedAssetLibrary = Me.AssetLibraries.FirstOrDefault
        End Sub

        Public Sub AddAssetLibraries(assetLibraries As IEnumerable(Of AssetLibrary))
            If assetLibraries Is Nothing Then Return
            For Each library As AssetLibrary In assetLibraries.OrderBy(Function(x) x.DisplayName)
                Me.AssetLibraries.Add(New InventorAssetLibrary(library))
            Next
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property AssetLibraries As ObjectModel.ObservableCollection(Of InventorAssetLibrary)

        ''' <summary>
        ''' AlsoNotifyFor, from the imported PropertyChanged library, also raises a notification for
        ''' SelectedAssetLibraryName whenever SelectedAssetLibrary changes, so bindings to the
        ''' derived name refresh.
        ''' </summary>
        <AlsoNotifyFor(NameOf(SelectedAssetLibraryName))>
        Public Property SelectedAssetLibrary As InventorAssetLibrary

        Public Property SelectedAssetLibraryName As String
            Get
                ' Reading requires a selected library; with none, this dereferences Nothing.
                Return SelectedAssetLibrary.AssetLibrary.DisplayName
            End Get
            Set(value As String)
                ' Uses First, so an unknown display name throws InvalidOperationException rather
                ' than clearing the selection.
                SelectedAssetLibrary = AssetLibraries.First(Function(x) x.AssetLibrary.DisplayName = value)
            End Set
        End Property
    End Class
End Namespace
