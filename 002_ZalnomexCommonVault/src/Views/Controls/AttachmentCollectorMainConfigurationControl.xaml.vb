' Creates its view model, passing the control itself to it, and sets that view model as the data
' context for the markup's bindings.
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class AttachmentCollectorMainConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentCollectorMainConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentCollectorMainConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub
#End Region

End Class
End Namespace
