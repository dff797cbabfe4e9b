' WPF window code-behind that builds its view model, binds it as the data context, locks the
' window while the view model's vault service is not connected, and puts the configuration service
' version in the title.
Imports System.Windows

Namespace Views.Windows

''' <summary>
''' iTools configuration raw mode
''' </summary>
Public Class iToolsConfigurationRawModeWindow
    Inherits Window


    Public Property ViewModel As ViewModels.iToolsConfigurationRawModeWindowViewModel

    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.iToolsConfigurationRawModeWindowViewModel
        Me.DataContext = ViewModel

        ' Disabling the window also disables every child control, so nothing can be edited without
        ' a vault connection.
        If Not ViewModel.VaultService.IsConnected Then
            Me.IsEnabled = False
        End If

        Title = String.Format("iTools Configuration Raw Mode Version {0}", Zalnomex.Common.Vault.Services.ConfigurationService.Version)
    End Sub
End Class
End Namespace
