Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemVariableConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemVariableConfigurationControlViewModel

    ''' <summary>
    ''' Used directly when no configuration is supplied. The other constructor chains here, so both
    ''' paths share the same XAML loading and view model setup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemVariableConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemVariable)
        ' The chained constructor creates ViewModel before the supplied configuration is assigned
        ' to it.
        Me.New()
        ' There is no null check, so a Nothing model is handed on as is.
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
