' Edits a JobProcessorPreProcessorBase. The view model is built with a reference to this control,
' bound as DataContext, and then given the model as its Configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorPreProcessorBaseConfigurationControl

        Public Property ViewModel As JobProcessorPreProcessorBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorPreProcessorBaseConfigurationControlViewModel(Me)
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorPreProcessorBase)
            Me.New()
            ViewModel.Configuration = model
        End Sub
    End Class 
End Namespace
