' Creates its view model with a reference to the control itself and sets it as the data context
' for bindings.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class AttachmentTabControl

#Region "Properties"
    Public Property ViewModel As AttachmentTabControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentTabControlViewModel(Me)
        DataContext = ViewModel
    End Sub
#End Region

End Class
End Namespace
