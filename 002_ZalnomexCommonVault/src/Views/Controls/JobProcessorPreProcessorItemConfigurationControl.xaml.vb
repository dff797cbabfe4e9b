' Binds a pre-processor item view model, created with a reference to this control, and the model
' constructor spreads one JobProcessorPreProcessorItem across that view model and two nested
' controls.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class JobProcessorPreProcessorItemConfigurationControl

#Region "Public Properties"

    Public Property ViewModel As JobProcessorPreProcessorItemConfigurationControlViewModel

#End Region

#Region "Construcor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorPreProcessorItemConfigurationControlViewModel(Me)

        DataContext = ViewModel
    End Sub

    Sub New(model As JobProcessorPreProcessorItem)
        ' This must run first because InitializeComponent creates ItemFileSyncControl and
        ' FileJobsControl; the model's file sync configuration and file jobs then go to their view
        ' models, and a Nothing model throws there.
        Me.New()

        'Setup Values
        ViewModel.Configuration = model
        ItemFileSyncControl.ViewModel.Configuration = model.ItemFileSyncronizationConfiguration
        FileJobsControl.ViewModel.Jobs = model.FileJobs
    End Sub

#End Region

End Class
End Namespace
