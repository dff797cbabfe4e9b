' WPF user control code-behind; its view model is the binding source and can start with a given
' QuickNewFile.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class QuickNewFileConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As QuickNewFileConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.ViewModel = New QuickNewFileConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As QuickNewFile)
        ' Chaining here creates the view model before Configuration is set on it.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
