' WPF user control code-behind that only creates its view model and sets it as the DataContext; no
' configuration can be passed in.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class UserGroupConfigurationControl
    Inherits System.Windows.Controls.UserControl
    Public Property ViewModel As UserGroupConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New UserGroupConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

End Class
End Namespace
