' Code-behind that binds the control to a newly created view model and, when a configuration model
' is supplied, hands it to that view model.
Option Explicit On
Option Infer Off

Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows.Controls

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobProcessorInventoriLogicConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorInventoriLogicConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobProcessorInventoriLogicConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorInventoriLogicConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorInventoriLogic)
        ' Chaining first means the XAML content and DataContext are both in place before
        ' Configuration is assigned.
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
