' Creates its view model and sets it as the data context, then copies the ListView's selected
' collectors into the view model whenever the selection changes.
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class AttachmentCollectorConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentCollectorConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentCollectorConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub
#End Region

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim selectedItems = CType(sender, ListView).SelectedItems
        ' OfType drops any item that is not an AttachmentCollectorBase, and ToArray fixes a copy
        ' that later selection changes cannot alter.
        ViewModel.SelectedAttachmentCollectors = selectedItems.OfType(Of AttachmentCollectorBase).ToArray
    End Sub

End Class
End Namespace
