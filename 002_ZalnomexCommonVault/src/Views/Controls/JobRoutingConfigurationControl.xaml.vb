' Wraps a JobRouting editor in a WPF user control whose XAML binds to its own view model.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobRoutingConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobRoutingConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New JobRoutingConfigurationControlViewModel()
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As JobRouting)
    ' Chaining first guarantees ViewModel exists before Configuration is assigned.
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
