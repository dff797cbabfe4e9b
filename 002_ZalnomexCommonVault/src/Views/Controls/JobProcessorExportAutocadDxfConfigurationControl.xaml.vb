' Code-behind that only loads the XAML UI; bindings use any inherited DataContext.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportAutocadDxfConfigurationControl
    Public Sub New()
        Me.InitializeComponent()
    End Sub
End Class
End Namespace
