' Binds a DWG export view model to the control, and the second constructor loads an existing
' JobProcessorExportInventorDwg into it.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class JobProcessorExportInventorDwgConfigurationControl

#Region "Public Properties"

    Public Property ViewModel As JobProcessorExportInventorDwgConfigurationControlViewModel

#End Region

#Region "Construcor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorExportInventorDwgConfigurationControlViewModel()

        DataContext = ViewModel
    End Sub

    Sub New(model As JobProcessorExportInventorDwg)
        ' Runs the default constructor first so the view model exists before Configuration is set.
        Me.New()

        'Setup Values
        ViewModel.Configuration = model
    End Sub

#End Region

End Class
End Namespace
