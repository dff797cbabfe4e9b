Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
''' <summary>
''' Interaction logic for QuickProcessConfigurationControl.xaml
''' </summary>
Public Class QuickProcessConfigurationControl
    Public Property ViewModel As QuickProcessConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New QuickProcessConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' ListView.SelectedItems is read-only and can't be bound, so the selection is copied into the
    ''' view model on every change.
    ''' </summary>
    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim selectedItems As IList = CType(sender, ListView).SelectedItems
        ' OfType drops any selected entry that is not a QuickProcessBase.
        Me.ViewModel.SelectedQuickProcesses = selectedItems.OfType(Of QuickProcessBase).ToArray
    End Sub

End Class
End Namespace
