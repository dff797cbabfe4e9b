' Lists lifecycle change actions for configuration. The view model receives the control and serves
' as DataContext, and list selection is copied into the view model as a typed array.
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class LifeCycleChangeActionConfigurationControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As LifeCycleChangeActionConfigurationControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New LifeCycleChangeActionConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

#Region "Event Handlers"

  ''' <summary>
  ''' Replaces the view model's selection with a snapshot of the current list selection each time it
  ''' changes.
  ''' </summary>
  Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    ' DirectCast throws if the sender is not a ListView.
    Dim lv = DirectCast(sender, ListView)
    Dim slcms As System.Collections.IList = lv.SelectedItems
    ' OfType drops any selected item that is not a LifeCycleChangeActionBase. An empty selection
    ' yields an empty array, not Nothing.
    Me.ViewModel.SelectedLifeCycleChangeActions = slcms.OfType(Of LifeCycleChangeActionBase).ToArray
  End Sub

#End Region

End Class
End Namespace
