' Edits a file preprocessor configuration. The model constructor gives the whole model to this
' view model and its parent folder condition to the nested condition control.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorPreProcessorFileConfigurationControl
        Public Property ViewModel As JobProcessorPreProcessorFileConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorPreProcessorFileConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(model As Models.JobProcessorPreProcessorFile)
            ' Chained first so that ViewModel and ParentFolderConditionConfigurationControl exist
            ' before they are assigned to.
            Me.New()
            ViewModel.Configuration = model
            ParentFolderConditionConfigurationControl.ViewModel.Configuration = model.ParentFolderCondition
        End Sub
    End Class
End Namespace
