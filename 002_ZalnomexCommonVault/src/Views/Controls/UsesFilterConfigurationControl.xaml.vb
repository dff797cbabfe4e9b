' Builds its view model, handing it this control, binds it as data context, and copies every
' ListView selection change into the view model.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class UsesFilterConfigurationControl

    Public Property ViewModel As UsesFilterConfigurationControlViewModel

    Public Sub New()

        InitializeComponent()
        ViewModel = New UsesFilterConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Dim list As ListView = sender
        Dim selection As IList = list.SelectedItems
        ' Only items of type UsesFilterBase are kept, and an empty selection yields an empty
        ' array.
        ViewModel.SelectedUsesFilters = selection.OfType(Of UsesFilterBase).ToArray

    End Sub

End Class
End Namespace
