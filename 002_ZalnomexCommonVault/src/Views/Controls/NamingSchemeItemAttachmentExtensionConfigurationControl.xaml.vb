' Wraps a user control around its own configuration view model. A second constructor also hands an
' existing attachment-extension model to that view model.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemAttachmentExtensionConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemAttachmentExtensionConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemAttachmentExtensionConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemAttachmentExtension)
        ' Chaining to the parameterless constructor first means InitializeComponent has run and
        ' ViewModel exists before Configuration is assigned.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
