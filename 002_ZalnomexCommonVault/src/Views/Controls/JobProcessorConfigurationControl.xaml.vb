' Code-behind for the job processor list: it builds a view model that gets a reference to this
' control, makes it the binding source, and pushes each ListView selection change into it.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class JobProcessorConfigurationControl

#Region "Public Properties"

    Public Property ViewModel As JobProcessorsConfigurationControlViewModel

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorsConfigurationControlViewModel(Me)

        DataContext = ViewModel
    End Sub

#End Region

#Region "Event Handler"

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim myListView As ListView = sender
        Dim selItems As System.Collections.IList = myListView.SelectedItems
        ' OfType skips selected items that are not JobProcessorBase, and ToArray takes a snapshot,
        ' so an empty selection gives an empty array rather than Nothing.
        ViewModel.SelectedJobProcessors = selItems.OfType(Of Models.JobProcessorBase).ToArray
    End Sub

#End Region

End Class
End Namespace
