' Edits a JobScheduledJobPurge. The view model is created with this control and made the
' DataContext, so XAML bindings resolve against it.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class JobScheduledJobPurgeConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobScheduledJobPurgeConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New JobScheduledJobPurgeConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As JobScheduledJobPurge)
    ' Runs the parameterless constructor first, otherwise ViewModel would be Nothing here.
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
