' Creates the job view model with a back-reference to this control and forwards the ListView's
' multi-selection to it as a JobBase array.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobConfigurationControl

        Public ViewModel As JobConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New JobConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub
        ''' <summary>
        ''' Wired from XAML. Each change replaces SelectedJobs with a new array holding only JobBase
        ''' entries, so an empty selection gives an empty array, not Nothing.
        ''' </summary>
        Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            Dim selectedItems = CType(sender, System.Windows.Controls.ListView).SelectedItems
            ViewModel.SelectedJobs = selectedItems.OfType(Of JobBase)().ToArray()

        End Sub
    End Class
End Namespace
