' Edits a JobProcessorExportInventorAdsk. The model constructor only sets it as the view model's
' Configuration, because there are no nested controls to fill.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorExportInventorAdskConfigurationControl

        Public Property ViewModel As JobProcessorExportInventorAdskConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorExportInventorAdskConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorExportInventorAdsk)
            ' This creates and binds the view model before it receives the model.
            Me.New()

            ViewModel.Configuration = model

        End Sub
    End Class 
End Namespace
