' Code-behind that builds the XAML, creates a view model handed this control, sets it as
' DataContext, and optionally assigns a configuration model.
Option Explicit On
Option Infer Off


Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobRouterConfigurationControl.xaml
''' </summary>
Partial Public Class JobRouterConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Property ViewModel As JobRouterConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ' The control passes itself in after InitializeComponent, so its XAML content already
        ' exists.
        ViewModel = New JobRouterConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobRouter)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class

End Namespace
