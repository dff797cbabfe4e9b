' Tree of content center items whose current selection is copied into the view model.
Imports System.Windows
Imports Zalnomex.Common.Inventor.ViewModels

Namespace Views.Controls

    Public Class ContentCenterTreeView

        Public Property ViewModel As ContentCenterTreeViewViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ContentCenterTreeViewViewModel
            DataContext = ViewModel
        End Sub

        Private Sub SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
            ' DirectCast throws if the new node is not a ContentCenterItem; a Nothing NewValue
            ' just clears the selection.
            ViewModel.SelectedContentCenterItem = DirectCast(e.NewValue, Models.ContentCenterItem)
        End Sub

    End Class

End Namespace
