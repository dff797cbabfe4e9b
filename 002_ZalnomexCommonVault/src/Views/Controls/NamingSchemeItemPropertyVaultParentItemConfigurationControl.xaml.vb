' Gives this user control its own configuration view model as its data context. The overload first
' runs that same setup, then stores the supplied parent-item vault-property model in
' Configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemPropertyVaultParentItemConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemPropertyVaultParentItemConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemPropertyVaultParentItemConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemPropertyVaultParentItem)
        ' The parameterless constructor has to run before the assignment, because it is what
        ' creates ViewModel and loads the control's XAML content.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
