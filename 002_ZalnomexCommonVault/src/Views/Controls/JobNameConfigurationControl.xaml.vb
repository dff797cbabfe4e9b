' Binds the job-name configuration view to a view model that holds a back-reference to the
' control, and forwards list selections to it.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobNameConfigurationControl

    Public ViewModel As JobNameConfigurationControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        ViewModel = New JobNameConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Dim items = DirectCast(sender, ListView).SelectedItems
        ' Each selection change replaces the whole array, and items not of type JobNameBase are
        ' skipped.
        Me.ViewModel.SelectedJobNames = items.OfType(Of JobNameBase)().ToArray()

    End Sub

End Class
End Namespace
