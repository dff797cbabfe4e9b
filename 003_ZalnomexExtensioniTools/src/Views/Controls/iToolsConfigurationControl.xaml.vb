' Creates the configuration control's view model with a back-reference to the control and exposes
' it as the binding source.
Imports Zalnomex.Common.Extension.Interfaces
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Controls
    Partial Public Class iToolsConfigurationControl

        Public Property ViewModel As ViewModels.iToolsConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.iToolsConfigurationControlViewModel(Me)
            DataContext = ViewModel
        End Sub

    End Class
End Namespace
