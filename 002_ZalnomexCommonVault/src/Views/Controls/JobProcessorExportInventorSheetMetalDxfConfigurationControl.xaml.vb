' Configuration editor for the Inventor sheet-metal DXF export job. It creates its own view model
' as data context and can be opened on an existing configuration model.
Imports System.Windows.Controls

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportInventorSheetMetalDxfConfigurationControl.xaml
    ''' </summary>
    Partial Public Class JobProcessorExportInventorSheetMetalDxfConfigurationControl
        Inherits UserControl

        Public Property ViewModel As ViewModels.JobProcessorExportInventorSheetMetalDxfConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.JobProcessorExportInventorSheetMetalDxfConfigurationControlViewModel
            DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.JobProcessorExportInventorSheetMetalDxf)
            ' Runs the default constructor first so the view model exists before the given model
            ' is assigned to its Configuration.
            Me.New
            ViewModel.Configuration = model
        End Sub
    End Class
End Namespace
