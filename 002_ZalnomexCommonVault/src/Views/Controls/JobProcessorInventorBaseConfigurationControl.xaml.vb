' Code-behind that sets a fresh view model as DataContext after building the XAML, and optionally
' loads a configuration model into it.
Option Explicit On
Option Infer Off

Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorInventorBaseConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorInventorBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobProcessorInventorBaseConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorInventorBaseConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorInventorBase)
        Me.New()
        ' The model is passed through unchanged; this code does no check for Nothing.
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
