' Binds an image-export view model to the control, and the second constructor loads an existing
' JobProcessorExportImage into it.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class JobProcessorExportImageConfigurationControl

#Region "Public Properties"

    Public Property ViewModel As JobProcessorExportImageConfigurationControlViewModel

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorExportImageConfigurationControlViewModel()

        DataContext = ViewModel
    End Sub

    Sub New(model As JobProcessorExportImage)
        ' Runs the default constructor first so the view model exists before Configuration is set.
        Me.New()

        'Setup Values
        ViewModel.Configuration = model
    End Sub

#End Region

End Class
End Namespace
