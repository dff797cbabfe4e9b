' Unlike the other controls here, this view model is constructed without a reference to its
' control and serves as the DataContext for XAML bindings.
Imports Zalnomex.Common.Extension.Interfaces
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Controls
    Partial Public Class iToolsManageJobsConfigurationControl

        Public Property ViewModel As ViewModels.iToolsManageJobsConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.iToolsManageJobsConfigurationControlViewModel
            DataContext = ViewModel

        End Sub

    End Class
End Namespace
