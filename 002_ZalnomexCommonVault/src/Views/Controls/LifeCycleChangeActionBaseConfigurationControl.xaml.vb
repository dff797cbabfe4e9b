' Hosts editing of a LifeCycleChangeActionBase. The control creates its view model, passes itself
' in, binds it as DataContext, and can load a model into Configuration.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class LifeCycleChangeActionBaseConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As LifeCycleChangeActionBaseConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New LifeCycleChangeActionBaseConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As LifeCycleChangeActionBase)
    Me.New
    ' Assignment relies on the chained constructor having created ViewModel.
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
