' Code-behind that binds the control to a new view model; unlike the sibling controls, that view
' model gets no reference back to the control.
Imports System.Windows.Controls

Namespace Views.Controls
Partial Public Class VaultExplorerHiddenCommandsConfigurationControl

#Region " Properties "
  Public Property ViewModel As ViewModels.VaultExplorerHiddenCommandsConfigurationControlViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.VaultExplorerHiddenCommandsConfigurationControlViewModel()
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
