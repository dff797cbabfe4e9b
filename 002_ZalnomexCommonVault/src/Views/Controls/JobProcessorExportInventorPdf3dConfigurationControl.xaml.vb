' Code-behind that binds a new view model as DataContext. Its overload assigns a supplied
' JobProcessorExportInventorPdf3d to that view model's Configuration once base setup has run.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportInventorPdf3dConfigurationControl

    Public Property ViewModel As JobProcessorExportInventorPdf3dConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportInventorPdf3dConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportInventorPdf3d)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
