Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobScheduledConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobScheduledConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    ' The view model is created only after InitializeComponent has loaded the XAML, and it
    ' receives this control itself.
    Me.ViewModel = New JobScheduledConfigurationControlViewModel(Me)
    ' Setting DataContext makes the XAML bindings resolve against this same view model.
    Me.DataContext = Me.ViewModel
  End Sub

End Class
End Namespace
