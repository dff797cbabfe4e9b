' WPF editor for a LifeCycleChangeActionItem. It creates and binds a view model holding this
' control, and the model overload assigns Configuration afterward.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class LifeCycleChangeActionItemConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As LifeCycleChangeActionItemConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New LifeCycleChangeActionItemConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As LifeCycleChangeActionItem)
    ' ViewModel is created by this chained call, so it must precede the assignment.
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
