' Code-behind for a WPF user control that binds to its own view model and keeps that view model's
' QuickProjectBase selection in step with the list view.
Imports System.Collections
Imports System.Linq
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class QuickProjectConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As QuickProjectConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New QuickProjectConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

#Region " EVENTS "

    Private Sub ListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim selectedItemsListSelect As IList = DirectCast(sender, ListView).SelectedItems

        ' Each change rebuilds the array from all selected items; items of other types are
        ' filtered out by OfType.
        Me.ViewModel.SelectedQuickProjects = selectedItemsListSelect.OfType(Of QuickProjectBase).ToArray()

    End Sub

#End Region 'EVENTS

End Class
End Namespace
