' WPF user control that creates its view model and binds to it; the overload then loads a
' ComputerGroupBase into that view model.
Imports System.Windows.Markup
Imports System.windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class ComputerGroupBaseConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ComputerGroupBaseConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ComputerGroupBaseConfigurationControlViewModel
        DataContext = ViewModel
    End Sub
    Public Sub New(model As ComputerGroupBase)
        ' Chains to the parameterless constructor so ViewModel exists before Configuration is
        ' assigned.
        MyClass.New()
        ViewModel.Configuration = model
    End Sub

End Class
End Namespace
