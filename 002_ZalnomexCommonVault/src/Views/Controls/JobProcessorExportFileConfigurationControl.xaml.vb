' Code-behind that binds a fresh view model as DataContext. The second constructor accepts any
' JobProcessorExportFileBase and, after the base setup, stores it as that view model's
' Configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportFileConfigurationControl

    Public Property ViewModel As JobProcessorExportFileConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportFileConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportFileBase)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
