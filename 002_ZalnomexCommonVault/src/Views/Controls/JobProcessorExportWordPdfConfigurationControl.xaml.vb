' Code-behind that binds the control to a new view model and, when given a configuration model,
' assigns it to that view model's Configuration.
Option Explicit On
Option Infer Off

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorExportWordPdfConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorExportWordPdfConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As ViewModels.JobProcessorExportWordPdfConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New ViewModels.JobProcessorExportWordPdfConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorExportWordPdf)
        ' Must run first; without it ViewModel would still be Nothing on the next line.
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
