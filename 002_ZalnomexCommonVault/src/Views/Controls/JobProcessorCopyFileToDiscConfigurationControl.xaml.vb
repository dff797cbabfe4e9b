' Code-behind that binds a copy-file-to-disc view model to the control, and whose second
' constructor loads an existing JobProcessorCopyFileToDisc into it.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class JobProcessorCopyFileToDiscConfigurationControl

#Region "Public Properties"

    Public ViewModel As JobProcessorCopyFileToDiscConfigurationControlViewModel

#End Region

#Region "Construcor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorCopyFileToDiscConfigurationControlViewModel()
        DataContext = ViewModel
    End Sub

    Sub New(model As JobProcessorCopyFileToDisc)
        ' Chaining runs InitializeComponent and creates the view model first, so ViewModel is not
        ' Nothing when Configuration is assigned.
        Me.New()

        'Setup Values
        ViewModel.Configuration = model
    End Sub

#End Region

End Class
End Namespace
