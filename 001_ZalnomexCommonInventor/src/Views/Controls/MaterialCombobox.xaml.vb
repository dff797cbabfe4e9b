' Material picker whose view model gets a reference to this control at construction. The document
' and occurrence arrive through the two-argument constructor or a later Initialize call, and
' CommitValue passes them with the selected asset to InventorService.SetMaterial.
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls
Imports System.Runtime.CompilerServices

Namespace Views.Controls

    Partial Public Class MaterialCombobox
        Inherits System.Windows.Controls.UserControl
        Implements IInventorControlExtension2


        Public ViewModel As MaterialComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New MaterialComboboxViewModel(Me)
            DataContext = ViewModel
        End Sub

        Public Sub New(doc As Global.Inventor.PartDocument, componentOccurence As Global.Inventor.ComponentOccurrence)
            ' Chaining first is required because ViewModel is only created in the parameterless
            ' constructor.
            Me.New()
            ViewModel.Initialize(doc, componentOccurence)
        End Sub

        Public Sub Initialize(doc As Global.Inventor.PartDocument, componentOccurence As Global.Inventor.ComponentOccurrence)
            ViewModel.Initialize(doc, componentOccurence)
        End Sub

        Public Sub CommitValue() Implements IInventorControlExtension2.CommitValue
            ' With no material selected, commit leaves the part untouched.
            If ViewModel.SelectedAsset IsNot Nothing Then
                InventorService.Instance.SetMaterial(ViewModel.Document, ViewModel.ComponentOccurence, ViewModel.SelectedAsset.Asset)
            End If
        End Sub

    End Class

End Namespace
