' Code-behind that binds a fresh view model as DataContext. Its second constructor reuses that
' setup and then hands a JobProcessorExportInventorRfa to the view model as Configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportInventorRfaConfigurationControl

    Public Property ViewModel As JobProcessorExportInventorRfaConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportInventorRfaConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportInventorRfa)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
