' Code-behind for a WPF control that creates a view model and sets it as DataContext so the XAML
' bindings resolve against it. An optional JobProcessorExportInventorModelBase is passed on to
' that view model.
Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.JobFramework
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Helpers
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels
Imports Vault.Currency.Entities
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Views.Controls
Public Class JobProcessorExportInventorModelBaseConfigurationControl

    Public Property ViewModel As JobProcessorExportInventorModelBaseConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorExportInventorModelBaseConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    ''' <summary>
    ''' Me.New() runs first so that ViewModel is non-null when Configuration is assigned below.
    ''' </summary>
    Public Sub New(model As JobProcessorExportInventorModelBase)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
