' Lets a user pick an appearance for a part document or a virtual component occurrence using two
' linked combo boxes. Initialize fills the library box with only those asset libraries that hold
' appearance assets. A selection handler then refills the asset box from the chosen library and
' preselects the current render style. Finally the application's active appearance library is
' selected by display name.
Imports System.ComponentModel
Imports PropertyChanged
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls
Imports Zalnomex.Common.Inventor.ViewModels

Namespace ViewModels
    Public Class AppearanceControlViewModel
        Implements INotifyPropertyChanged


        ''' <summary>
        ''' The parameters, not the Document and ComponentOccurence fields, are what the handler
        ''' below captures, so reassigning the fields later does not change which render style it
        ''' preselects.
        ''' </summary>
        Public Sub Initialize(inventorAppearanceControl As AppearanceControl, doc As PartDocument, componentOccurence As ComponentOccurrence)
            Me.Document = doc
            Me.ComponentOccurence = componentOccurence
            Dim libraries As New List(Of AssetLibrary)
            For Each [lib] As AssetLibrary In InventorService.Instance.InventorApplication.AssetLibraries
                If [lib].AppearanceAssets.Count > 0 Then libraries.Add([lib])
            Next
            inventorAppearanceControl.AssetLibraryCombobox.Initialize(libraries.ToArray)
            ' The handler is attached before the active library is selected at the end, so that if
            ' that selection raises SelectionChanged, the asset box is already filled for it.
            AddHandler inventorAppearanceControl.AssetLibraryCombobox.SelectionChanged, Sub(sender As Object, e As SelectionChangedEventArgs)
                                                                                            inventorAppearanceControl.AssetCombobox.Initialize(inventorAppearanceControl.AssetLibraryCombobox.ViewModel.SelectedAssetLibrary.AssetLibrary.AppearanceAssets)
                                                                                            ' Select Case True takes the first true case, so a
                                                                                            ' document wins over an occurrence. When both are
                                                                                            ' Nothing, no asset is preselected. The occurrence
                                                                                            ' branch requires a VirtualComponentDefinition, or
                                                                                            ' DirectCast throws.
                                                                                            Select Case True
                                                                                                Case doc IsNot Nothing
                                                                                                    inventorAppearanceControl.AssetCombobox.ViewModel.SelectedAssetName = doc.ActiveRenderStyle.Name
                                                                                                Case componentOccurence IsNot Nothing
                                                                                                    inventorAppearanceControl.AssetCombobox.ViewModel.SelectedAssetName = DirectCast(componentOccurence.Definition, VirtualComponentDefinition).Material.RenderStyle.Name
                                                                                            End Select
                                                                                        End Sub
            ' The active library's display name must match a library kept by the filter above, or
            ' the setter's First call throws; a library with zero appearance assets, for example,
            ' was never added.
            inventorAppearanceControl.AssetLibraryCombobox.ViewModel.SelectedAssetLibraryName = InventorService.Instance.InventorApplication.ActiveAppearanceLibrary.DisplayName
        End Sub

        Friend Document As PartDocument
        Friend ComponentOccurence As ComponentOccurrence

        Public Sub New()

        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
