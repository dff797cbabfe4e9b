Imports System.Windows.Markup
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ComputerGroupConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ComputerGroupConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ComputerGroupConfigurationControlViewModel
        ' Set after InitializeComponent, so bindings declared in the layout resolve against this
        ' view model.
        DataContext = ViewModel
    End Sub

End Class
End Namespace
