' WPF user control code-behind that creates a view model without a control reference and makes it
' the DataContext for its bindings.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class UserGroupEnableDisableConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As UserGroupEnableDisableConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New UserGroupEnableDisableConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

End Class
End Namespace
