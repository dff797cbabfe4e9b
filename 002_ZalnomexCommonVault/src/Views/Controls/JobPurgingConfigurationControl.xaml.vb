' Code-behind that binds a new view model as DataContext and, when given a configuration model,
' assigns it to that view model's Configuration.
Option Explicit On
Option Infer Off

Namespace Views.Controls
Partial Public Class JobPurgingConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As ViewModels.JobPurgingConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New ViewModels.JobPurgingConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobPurging)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
