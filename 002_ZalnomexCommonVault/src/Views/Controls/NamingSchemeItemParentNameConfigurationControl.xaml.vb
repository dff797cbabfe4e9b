' Creates a view model when the control is constructed and uses it as the data context. The model
' overload reuses that setup, then assigns the parent-name model as the Configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemParentNameConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemParentNameConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemParentNameConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemParentName)
        ' The base constructor must run first so that ViewModel is not Nothing when its
        ' Configuration is set on the next line.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
