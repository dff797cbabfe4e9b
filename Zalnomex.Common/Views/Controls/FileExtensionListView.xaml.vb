Imports Zalnomex.Common.ViewModels

Namespace Views.Controls
    ''' <summary>
    ''' Edits a list of file extensions; the caller hands its list to ViewModel.FileExtensions.
    ''' </summary>
    Partial Public Class FileExtensionListView

        Public Property ViewModel As FileExtensionListViewViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New FileExtensionListViewViewModel()
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
