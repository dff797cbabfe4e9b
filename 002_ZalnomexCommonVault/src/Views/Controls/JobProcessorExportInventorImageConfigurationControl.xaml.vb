' Code-behind that binds its own view model as DataContext. The overload taking a
' JobProcessorExportInventorImage runs that setup first, then assigns the model as the view
' model's Configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportInventorImageConfigurationControl

    Public Property ViewModel As JobProcessorExportInventorImageConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportInventorImageConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportInventorImage)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
