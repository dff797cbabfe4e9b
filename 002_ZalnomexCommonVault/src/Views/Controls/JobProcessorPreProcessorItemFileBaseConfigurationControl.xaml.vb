' Edits a JobProcessorPreProcessorItemFileBase. It assigns the model as the view model's
' Configuration and passes its previous-state condition lists to the nested condition-list
' control, with adding new lists enabled.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorPreProcessorItemFileBaseConfigurationControl

        Public Property ViewModel As JobProcessorPreProcessorItemFileBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorPreProcessorItemFileBaseConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorPreProcessorItemFileBase)
            ' This must come before the assignments, which would otherwise hit a Nothing ViewModel
            ' or child control.
            Me.New()

            ViewModel.Configuration = model
            PreviousStateConditionListConfigurationControl.ViewModel.ConditionLists = model.PreviousStateConditionLists
            PreviousStateConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
        End Sub
    End Class 
End Namespace
