' Code-behind that creates the control's view model, makes it the DataContext, and optionally
' assigns an existing configuration model to it.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorExportVisioPdfConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorExportVisioPdfConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As ViewModels.JobProcessorExportVisioPdfConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New ViewModels.JobProcessorExportVisioPdfConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorExportVisioPdf)
        Me.New()
        ' Me.New() has already created the view model, so Configuration is set on the same
        ' instance the bindings use.
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
