' Shows job processor containers. The view model also gets a reference to this control, and it
' learns the current multi-selection only through the SelectionChanged handler.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Imports System.Linq

Namespace Views.Controls
    Public Class JobProcessorContainerConfigurationControl

        Public Property ViewModel As JobProcessorContainerConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorContainerConfigurationControlViewModel(Me)
            DataContext = ViewModel
        End Sub

        ' Quelle : https://www.codeproject.com/Questions/819287/How-to-access-selected-items-of-ListView-in-xaml
        Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            Dim listView = DirectCast(sender, ListView)
            Dim selectedItems = listView.SelectedItems
            ' A fresh array is taken on each change. OfType drops any item that is not a
            ' JobProcessorContainer, and an empty selection yields an empty array.
            ViewModel.SelectedJobProcessorContainers =
            selectedItems.OfType(Of JobProcessorContainer)().ToArray()
        End Sub
    End Class 
End Namespace
