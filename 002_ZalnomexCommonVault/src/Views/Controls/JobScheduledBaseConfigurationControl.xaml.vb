' Presents a JobScheduledBase for editing. A view model built with a reference to this control
' becomes the DataContext, and an overload preloads the model as its Configuration.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class JobScheduledBaseConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobScheduledBaseConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New JobScheduledBaseConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As JobScheduledBase)
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
