' Creates its view model, handing it the control itself, and sets it as the data context for the
' markup's bindings.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class AttachmentValidatorConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentValidatorConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentValidatorConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub

#End Region

End Class
End Namespace
