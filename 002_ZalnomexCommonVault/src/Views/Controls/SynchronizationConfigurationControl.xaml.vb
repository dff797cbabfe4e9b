' Binds the synchronization configuration view to a view model that keeps a back-reference to the
' control, and feeds list selections into it.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class SynchronizationConfigurationControl

    Public Property ViewModel() As SynchronizationConfigurationControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        Me.ViewModel = New SynchronizationConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Dim items = DirectCast(sender, ListView).SelectedItems
        ' Rebuilt on every selection change, and entries not of type SynchronizationBase are left
        ' out.
        Me.ViewModel.SelectedSynchronizations = items.OfType(Of SynchronizationBase)().ToArray()

    End Sub

End Class
End Namespace
