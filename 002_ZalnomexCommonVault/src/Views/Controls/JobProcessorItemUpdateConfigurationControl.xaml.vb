' Code-behind that creates the view model, makes it the DataContext after InitializeComponent, and
' optionally sets its Configuration from a model.
Option Explicit On
Option Infer Off

Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobProcessorItemUpdateConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorItemUpdateConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobProcessorItemUpdateConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorItemUpdateConfigurationControlViewModel
        ' Bindings declared in the XAML take effect against this instance from here on.
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorItemUpdate)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
