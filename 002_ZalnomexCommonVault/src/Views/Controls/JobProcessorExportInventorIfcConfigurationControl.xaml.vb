' Edits a JobProcessorExportInventorIfc. The model constructor only sets it as the view model's
' Configuration, because there are no nested controls to fill.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorExportInventorIfcConfigurationControl

        Public Property ViewModel As JobProcessorExportInventorIfcConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorExportInventorIfcConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorExportInventorIfc)
            ' This creates and binds the view model before it receives the model.
            Me.New()

            ViewModel.Configuration = model

        End Sub
    End Class 
End Namespace
