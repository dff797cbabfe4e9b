' Lists job queuers for configuration. The view model receives a reference to this control, and
' the list's multi-selection is pushed into the view model as an array.
Imports System.Windows.Controls

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobQueuerConfigurationControl.xaml
    ''' </summary>
    Partial Public Class JobQueuerConfigurationControl
        Inherits UserControl
        Public Property ViewModel As ViewModels.JobQueuerConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()

            ViewModel = New ViewModels.JobQueuerConfigurationControlViewModel(Me)
            DataContext = ViewModel
        End Sub

        Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            Dim list As IList = CType(sender, ListView).SelectedItems
            ' Each change replaces SelectedJobQueuers with the selected items that are
            ' JobQueuerBase; OfType drops items of other types, and an empty selection gives an
            ' empty array.
            Me.ViewModel.SelectedJobQueuers = list.OfType(Of Models.JobQueuerBase).ToArray
        End Sub
    End Class
End Namespace
