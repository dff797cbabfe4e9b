' WPF user control code-behind that binds to its own view model, optionally starting it with a
' given QuickNewFolder.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Partial Public Class QuickNewFolderConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As QuickNewFolderConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New QuickNewFolderConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As QuickNewFolder)
        ' Me.New() must run first, or ViewModel is still Nothing when Configuration is assigned.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
