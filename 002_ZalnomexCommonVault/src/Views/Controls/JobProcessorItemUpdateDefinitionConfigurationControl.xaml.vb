' Code-behind that builds the XAML UI, then creates a view model and binds it as DataContext,
' optionally loading a JobProcessorItemUpdateDefinition into it.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorItemUpdateDefinitionConfigurationControl

    Public Property ViewModel As JobProcessorItemUpdateDefinitionConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        ' Unlike most of these controls, the view model receives a reference to this control
        ' instance.
        Me.ViewModel = New JobProcessorItemUpdateDefinitionConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorItemUpdateDefinition)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
