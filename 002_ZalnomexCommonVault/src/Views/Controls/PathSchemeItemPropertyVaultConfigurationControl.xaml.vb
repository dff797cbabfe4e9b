Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeItemPropertyVaultConfigurationControl.xaml
''' </summary>
Public Class PathSchemeItemPropertyVaultConfigurationControl

    Public Property ViewModel As PathSchemeItemPropertyVaultConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New PathSchemeItemPropertyVaultConfigurationControlViewModel
        ' The bindings in PathSchemeItemPropertyVaultConfigurationControl.xaml resolve against
        ' this view model.
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As PathSchemeItemPropertyVault)
        ' Me.New must run first, because it creates the view model the Vault property item is
        ' handed to.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub
End Class
End Namespace
