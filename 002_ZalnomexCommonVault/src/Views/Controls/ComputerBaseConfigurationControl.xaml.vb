Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ComputerBaseConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ComputerBaseConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ComputerBaseConfigurationControlViewModel
        DataContext = ViewModel
    End Sub
    Public Sub New(model As ComputerBase)
        ' Chains to the parameterless constructor so ViewModel exists and is bound before
        ' Configuration is set on it.
        MyClass.New()
        ViewModel.Configuration = model
    End Sub

End Class
End Namespace
