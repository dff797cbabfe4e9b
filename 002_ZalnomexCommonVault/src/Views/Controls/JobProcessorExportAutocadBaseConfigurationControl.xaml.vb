' Code-behind for a WPF configuration control that builds its XAML-defined UI and attaches a new
' view model as DataContext, optionally handing that view model an existing
' JobProcessorExportAutocadBase configuration.
Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.JobFramework
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Helpers
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels
Imports Vault.Currency.Entities
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Views.Controls
Public Class JobProcessorExportAutocadBaseConfigurationControl

    Public Property ViewModel As JobProcessorExportAutocadBaseConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportAutocadBaseConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportAutocadBase)
        ' Chaining to the parameterless constructor first ensures ViewModel exists before
        ' Configuration is assigned to it.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
