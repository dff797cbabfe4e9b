' Code-behind for a WPF user control that binds to its own view model and forwards the list view's
' current selection to it.
Imports System.Collections
Imports System.Linq
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class QuickNewConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As QuickNewConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New QuickNewConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

#Region " EVENTS "

    Private Sub ListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim selectedItemsListSelect As IList = DirectCast(sender, ListView).SelectedItems

        ' Every selection change replaces the whole array; OfType drops items that are not
        ' QuickNewBase, so an empty selection gives an empty array.
        Me.ViewModel.SelectedQuickNews = selectedItemsListSelect.OfType(Of QuickNewBase).ToArray()

    End Sub

#End Region 'EVENTS

End Class
End Namespace
