' Configuration editor for the Inventor Stp export job. It creates its own view model as data
' context and can be opened on an existing configuration model.
Imports System.Windows.Controls

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportInventorStpConfigurationControl.xaml
    ''' </summary>
    Partial Public Class JobProcessorExportInventorStpConfigurationControl
        Inherits UserControl

        Public Property ViewModel As ViewModels.JobProcessorExportInventorStpConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.JobProcessorExportInventorStpConfigurationControlViewModel
            DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.JobProcessorExportInventorStp)
            ' Chains to the parameterless constructor, then places the passed model into the view
            ' model's Configuration.
            Me.New
            ViewModel.Configuration = model
        End Sub
    End Class
End Namespace
