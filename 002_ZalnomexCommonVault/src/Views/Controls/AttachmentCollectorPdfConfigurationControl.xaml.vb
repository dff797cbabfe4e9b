' Creates a view model for an AttachmentCollectorPdf configuration and sets it as the data
' context; the model constructor can also load a given configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class AttachmentCollectorPdfConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentCollectorPdfConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentCollectorPdfConfigurationControlViewModel
        DataContext = ViewModel
    End Sub

    Public Sub New(model As AttachmentCollectorPdf)
        ' The parameterless constructor runs first, so the view model exists before Configuration
        ' is set on it.
        Me.New()
        ViewModel.Configuration = model
    End Sub
#End Region

End Class
End Namespace
