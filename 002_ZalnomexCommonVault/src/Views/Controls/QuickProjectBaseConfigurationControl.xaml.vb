' WPF user control code-behind binding to a view model created without a reference to this
' control, optionally preset with a QuickProjectBase.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Partial Public Class QuickProjectBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As QuickProjectBaseConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New QuickProjectBaseConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As QuickProjectBase)
        ' Runs the parameterless constructor first so the view model exists to receive
        ' Configuration.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
