' Edits a LifeCycleChangeActionCustomObject. The view model gets a reference to this control and
' becomes the DataContext, and the overload copies the supplied model into Configuration.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class LifeCycleChangeActionCustomObjectConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As LifeCycleChangeActionCustomObjectConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New LifeCycleChangeActionCustomObjectConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As LifeCycleChangeActionCustomObject)
    ' Calling Me.New first ensures ViewModel is set before use.
    Me.New
    Me.ViewModel.Configuration = model
  End Sub

End Class
End Namespace
