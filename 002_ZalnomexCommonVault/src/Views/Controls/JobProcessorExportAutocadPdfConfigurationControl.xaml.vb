' Code-behind that binds a fresh view model as DataContext and can load an existing
' JobProcessorExportAutocadPdf into it through the second constructor.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportAutocadPdfConfigurationControl

    Public Property ViewModel As JobProcessorExportAutocadPdfConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportAutocadPdfConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportAutocadPdf)
        ' Me.New() must run first, or ViewModel would still be Nothing on the next line.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
