' Hosts a change-order preprocessor configuration and can be loaded from a model. The model
' constructor first runs the default one, then hands the model's file and item job lists to two
' nested job controls.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobProcessorPreProcessorChangeOrderConfigurationControl
        Public Property ViewModel As JobProcessorPreProcessorChangeOrderConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New JobProcessorPreProcessorChangeOrderConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(model As Models.JobProcessorPreProcessorChangeOrder)
            ' Must run first, because InitializeComponent creates FileJobsControl and
            ' ItemJobsControl and the default constructor creates ViewModel, and all of these are
            ' used below.
            Me.New()
            ViewModel.Configuration = model
            FileJobsControl.ViewModel.Jobs = model.FileJobs
            ItemJobsControl.ViewModel.Jobs = model.ItemJobs
        End Sub
    End Class
End Namespace
