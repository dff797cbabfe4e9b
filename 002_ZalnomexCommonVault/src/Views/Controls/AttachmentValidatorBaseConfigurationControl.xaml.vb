' Creates a view model for an AttachmentValidatorBase configuration, passing the control itself,
' and sets it as the data context.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class AttachmentValidatorBaseConfigurationControl

#Region "Properties"
    Public Property ViewModel As AttachmentValidatorBaseConfigurationControlViewModel
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ViewModel = New AttachmentValidatorBaseConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub

    Public Sub New(model As AttachmentValidatorBase)
        ' Chaining first ensures the view model exists before the given model becomes its
        ' Configuration.
        Me.New()
        ViewModel.Configuration = model
    End Sub
#End Region

End Class
End Namespace
