' Code-behind for a configuration window that wires up its view model.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Services
Imports System
Imports System.Windows
Imports System.Windows.Controls

Namespace Views.Windows
Public Class PropertyDefinitionConfigurationWindow

    Public Property ViewModel As PropertyDefinitionConfigurationWindowViewModel
    
    Public Sub New()
        InitializeComponent()
        ' The view model is built only after InitializeComponent, so the window it receives
        ' already has its markup loaded.
        ViewModel = New PropertyDefinitionConfigurationWindowViewModel(Me)
        Me.DataContext = ViewModel
    End Sub

End Class
End Namespace
