' Creates a view model for an AttachmentCollectorBase configuration and sets it as the data
' context, so the markup's bindings read from it.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class AttachmentCollectorBaseConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentCollectorBaseConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentCollectorBaseConfigurationControlViewModel
        DataContext = ViewModel
    End Sub

    Public Sub New(model As AttachmentCollectorBase)
        ' Chaining to the parameterless constructor creates the view model before the model is
        ' assigned to it.
        Me.New()
        ViewModel.Configuration = model
    End Sub
#End Region

End Class
End Namespace
