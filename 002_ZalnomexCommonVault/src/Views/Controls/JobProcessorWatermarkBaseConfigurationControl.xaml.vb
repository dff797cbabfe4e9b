' Code-behind that binds the control to a new view model and, in the overload, assigns the given
' configuration model to it.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobProcessorWatermarkBaseConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorWatermarkBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' A public field rather than a property; DataContext receives its value once, so reassigning
    ''' the field later leaves the bindings on the old instance.
    ''' </summary>
    Public ViewModel As JobProcessorWatermarkBaseConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorWatermarkBaseConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorWatermarkBase)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
