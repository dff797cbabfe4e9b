' Edits a JobScheduledJobRoute through a view model that is bound as DataContext and optionally
' seeded with a model.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class JobScheduledJobRouteConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobScheduledJobRouteConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    ' The view model is built after InitializeComponent, so the XAML elements reachable through
    ' this control already exist.
    Me.ViewModel = New JobScheduledJobRouteConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As JobScheduledJobRoute)
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
