Imports System.Windows.Markup
Imports System.windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class ComputerGroupEnableDisableConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ComputerGroupEnableDisableConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ComputerGroupEnableDisableConfigurationControlViewModel
        ' Assigned after InitializeComponent; the layout's bindings then resolve against this view
        ' model as their data context.
        DataContext = ViewModel
    End Sub

End Class
End Namespace
