' Code-behind that creates a view model, makes it the DataContext for the XAML bindings, and can
' seed it with a JobProcessorExportAutocadPdfDwfBase configuration.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportAutocadPdfDwfBaseConfigurationControl

    Public Property ViewModel As JobProcessorExportAutocadPdfDwfBaseConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportAutocadPdfDwfBaseConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub


    ''' <summary>
    ''' Base setup runs first, so Configuration is assigned to a view model already bound as
    ''' DataContext.
    ''' </summary>
    Public Sub New(model As JobProcessorExportAutocadPdfDwfBase)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub


End Class
End Namespace
