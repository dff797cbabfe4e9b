' Edits a JobProcessorDeleteAttachment. Its attachment condition lists go to the condition-list
' control, where adding lists is enabled, and its delete-on-disc file extensions go to the file
' extension list view.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls 
    Public Class JobProcessorDeleteAttachmentConfigurationControl
        Public ViewModel As JobProcessorDeleteAttachmentConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()

            ViewModel = New JobProcessorDeleteAttachmentConfigurationControlViewModel()
            DataContext = ViewModel
        End Sub

        Public Sub New(model As JobProcessorDeleteAttachment)
            ' This runs InitializeComponent and creates the view model before the child controls
            ' are touched.
            Me.New()

            ViewModel.Configuration = model

            ConditionListControl.ViewModel.ConditionLists = model.AttachmentConditionLists
            ConditionListControl.ViewModel.AddConditionListEnabled = True
            FileExtensionListView.ViewModel.FileExtensions = model.DeleteOnDiscFileExtensions

        End Sub
    End Class 
End Namespace
