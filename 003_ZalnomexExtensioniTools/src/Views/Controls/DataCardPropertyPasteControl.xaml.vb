' Code-behind for pasting data card properties: it binds a view model that also holds a reference
' to this control, and mirrors the grid's selected rows into it.
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class DataCardPropertyPasteControl

        Public Property ViewModel As ViewModels.DataCardPropertyPasteControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyPasteControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Private Sub DataGrid_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
            Dim listBox As DataGrid = TryCast(sender, DataGrid)
            Dim selectedItems As System.Collections.IList = listBox.SelectedItems
            ' Rows that are not DataCardPropertyPaste are dropped by OfType, and an empty
            ' selection gives an empty array.
            ViewModel.SelectedDataCardPropertyPastes = selectedItems.OfType(Of Models.DataCardPropertyPaste)().ToArray()
        End Sub


    End Class

End Namespace
