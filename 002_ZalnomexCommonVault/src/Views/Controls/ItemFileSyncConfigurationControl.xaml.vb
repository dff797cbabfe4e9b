' Creates the control's view model, passing the control itself, and makes it the DataContext that
' the XAML bindings resolve against.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class ItemFileSyncConfigurationControl
        Public Property ViewModel As ItemFileSyncConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ItemFileSyncConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub
    End Class
End Namespace
