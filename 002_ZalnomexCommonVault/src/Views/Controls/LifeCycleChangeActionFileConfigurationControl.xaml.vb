' WPF editor for a LifeCycleChangeActionFile, binding its XAML to a view model created with this
' control and optionally preloaded with a model.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class LifeCycleChangeActionFileConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As LifeCycleChangeActionFileConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New LifeCycleChangeActionFileConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As LifeCycleChangeActionFile)
    ' The chained constructor must run first, because ViewModel is created there.
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
