Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ConditionListConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ConditionListConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ConditionListConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Throws InvalidCastException if this handler is raised by anything other than a ListView.
        Dim senderListView = CType(sender, ListView)
        ' This may seem like it's not needed but it is. A dependency property binding won't handle
        ' the initial single selection. You actually need to interrogate and set it.
        Dim selectedItems = senderListView.SelectedItems
        ' Keeps only ConditionList items, and replaces the whole array each time; an empty
        ' selection gives an empty array.
        ViewModel.SelectedConditionLists = selectedItems.OfType(Of ConditionList).ToArray
    End Sub

End Class
End Namespace
