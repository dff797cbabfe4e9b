' Edits a JobProcessorPreProcessorCustomObject. The view model gets a reference to this control,
' and the model's linked-entities jobs go to the nested jobs control.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorPreProcessorCustomObjectConfigurationControl

        Public Property ViewModel As JobProcessorPreProcessorCustomObjectConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorPreProcessorCustomObjectConfigurationControlViewModel(Me)
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorPreProcessorCustomObject)
            ' This must run first so that ViewModel and the child controls exist.
            Me.New()
            ViewModel.Configuration = model
            LinkedEntitiesJobsControl.ViewModel.Jobs = model.LinkedEntitiesJobs
        End Sub
    End Class
End Namespace
