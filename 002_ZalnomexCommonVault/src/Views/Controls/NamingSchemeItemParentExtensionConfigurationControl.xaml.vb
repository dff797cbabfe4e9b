Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemParentExtensionConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemParentExtensionConfigurationControlViewModel

    ''' <summary>
    ''' Loads the XAML markup, then pairs the control with a new view model. No configuration is
    ''' assigned on this path.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemParentExtensionConfigurationControlViewModel
        ' DataContext and ViewModel share one instance, so code reading ViewModel sees what the
        ' XAML bindings use.
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemParentExtension)
        ' The parameterless constructor builds ViewModel first; assigning Configuration before
        ' that would dereference Nothing.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
