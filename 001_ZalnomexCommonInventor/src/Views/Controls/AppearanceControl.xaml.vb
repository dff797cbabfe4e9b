' Hosts an appearance picker: the constructor creates the view model and makes it the binding
' context, Initialize hands the part document and occurrence to that view model, and CommitValue
' later writes the picked asset to the view model's document through InventorService.
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls
Imports System.Runtime.CompilerServices

Namespace Views.Controls

    Partial Public Class AppearanceControl
        Inherits System.Windows.Controls.UserControl
        Implements IInventorControlExtension2


        Public ViewModel As AppearanceControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New AppearanceControlViewModel
            DataContext = ViewModel
        End Sub

        Public Sub Initialize(app As Global.Inventor.Application, doc As Global.Inventor.PartDocument, componentOccurence As Global.Inventor.ComponentOccurrence)
            ViewModel.Initialize(Me, doc, componentOccurence)
        End Sub

        Public Sub CommitValue() Implements IInventorControlExtension2.CommitValue
            ' Nothing is written while AssetCombobox has no selected asset, so committing an
            ' untouched picker leaves the appearance unchanged.
            If AssetCombobox.ViewModel.SelectedAsset IsNot Nothing Then
                InventorService.Instance.SetAppearance(ViewModel.Document, AssetCombobox.ViewModel.SelectedAsset.Asset)
            End If
        End Sub

    End Class

End Namespace
