' WPF code-behind that builds the XAML UI, creates a view model, and makes it the DataContext so
' bindings resolve against it. A JobProcessorExportInventorBase can be supplied for the view model
' to show.
Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.JobFramework
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Helpers
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorExportInventorBaseConfigurationControl

    Public Property ViewModel As JobProcessorExportInventorBaseConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportInventorBaseConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    ''' <summary>
    ''' The chained call guarantees the view model and DataContext are in place before the
    ''' configuration is set.
    ''' </summary>
    Public Sub New(model As JobProcessorExportInventorBase)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
