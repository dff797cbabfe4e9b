' WPF code-behind that creates its own view model and binds it as DataContext. The second
' constructor reuses that setup, then assigns the supplied JobProcessorExportAutocadDwf as the
' view model's Configuration.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportAutocadDwfConfigurationControl

    Public Property ViewModel As JobProcessorExportAutocadDwfConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportAutocadDwfConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportAutocadDwf)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
