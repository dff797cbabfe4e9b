' Sets up this user control with a fresh view model as its data context. A model-taking
' constructor then hands a vault-property model to that view model's Configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemPropertyVaultConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemPropertyVaultConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemPropertyVaultConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemPropertyVault)
        ' Calling Me.New first builds the XAML content and the view model. Otherwise ViewModel
        ' would still be Nothing when Configuration is assigned below.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
