' Code-behind that builds the XAML, binds a fresh view model, and lets the model overload reuse
' that setup before handing the configuration to the view model.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls

Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorExportInventorXtConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorExportInventorXtConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobProcessorExportInventorXtConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorExportInventorXtConfigurationControlViewModel
        ' The XAML bindings resolve against this view model once it becomes the DataContext, so
        ' later changes to Configuration reach the screen through it.
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorExportInventorXt)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
