' Binds a JobProcessorBase to its editor and passes the model's jobs and condition lists to the
' nested job and condition-list controls.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorBaseConfigurationControl

        Public Property ViewModel As JobProcessorBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorBaseConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorBase)
            ' This must run first, because it creates the child controls and the ViewModel that
            ' the following lines dereference.
            Me.New()
            ViewModel.Configuration = model
            JobConfigurationControl.ViewModel.Jobs = model.Jobs
            ConditionListConfigurationControl.ViewModel.ConditionLists = model.ConditionLists
            ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
        End Sub

    End Class
End Namespace
