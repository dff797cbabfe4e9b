Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemModelStateNameConfigurationControl
    Inherits UserControl

    ''' <summary>
    ''' This auto-property has a public setter. Replacing its value does not rebind the control,
    ''' because DataContext is only assigned in the parameterless constructor.
    ''' </summary>
    Public Property ViewModel As NamingSchemeItemModelStateNameConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemModelStateNameConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemModelStateName)
        ' Chaining first guarantees ViewModel and DataContext exist before the given configuration
        ' is assigned.
        Me.New()
        ' The model is not checked, so a Nothing argument reaches the view model's Configuration
        ' unchanged.
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
