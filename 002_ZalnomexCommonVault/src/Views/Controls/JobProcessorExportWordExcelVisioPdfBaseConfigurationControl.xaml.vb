' Code-behind that builds the XAML, binds a new view model as DataContext, and, in the model
' overload, passes the configuration model to that view model.
Option Explicit On
Option Infer Off

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorExportWordExcelVisioPdfBaseConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorExportWordExcelVisioPdfBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As ViewModels.JobProcessorExportWordExcelVisioPdfBaseConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New ViewModels.JobProcessorExportWordExcelVisioPdfBaseConfigurationControlViewModel
        ' DataContext takes the instance held now; replacing ViewModel later would not move the
        ' bindings to the new object.
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorExportWordExcelVisioPdfBase)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
