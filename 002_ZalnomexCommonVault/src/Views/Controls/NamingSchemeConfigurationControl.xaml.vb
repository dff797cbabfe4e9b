' Creates this control's configuration view model when the control is constructed and sets it as
' the data context for the XAML bindings.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeConfigurationControlViewModel
        Me.DataContext = Me.ViewModel
    End Sub
End Class
End Namespace
