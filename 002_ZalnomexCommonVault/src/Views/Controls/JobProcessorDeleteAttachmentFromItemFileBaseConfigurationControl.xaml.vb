' Edits a JobProcessorDetachAttachmentFromItemFileBase. It sets the model as the view model's
' configuration and gives its attachment condition lists to the nested condition-list control with
' adding enabled.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels
Namespace Views.Controls
    Public Class JobProcessorDetachAttachmentFromItemFileBaseConfigurationControl
        Public ViewModel As JobProcessorDetachAttachmentFromItemFileBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorDetachAttachmentFromItemFileBaseConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorDetachAttachmentFromItemFileBase)
            ' Delegating first makes sure the child control and ViewModel exist, because without
            ' it they would still be Nothing here.
            Me.New()
            ViewModel.Configuration = model
            AttachmentConditionListConfigurationControl.ViewModel.ConditionLists = model.AttachmentConditionLists
            AttachmentConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
        End Sub
    End Class 
End Namespace
