' Code-behind that binds the control to its own view model, which can be preloaded with a
' hidden-command configuration model.
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Partial Public Class VaultExplorerHiddenCommandBaseConfigurationControl

#Region " Properties "
  Public Property ViewModel As ViewModels.VaultExplorerHiddenCommandBaseConfigurationControlViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.VaultExplorerHiddenCommandBaseConfigurationControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

  Public Sub New(model As VaultExplorerHiddenCommandBase)
    ' Chaining to the parameterless constructor first builds the view model and sets the data
    ' context, so Configuration below has an object to land on.
    Me.New()
    Me.ViewModel.Configuration = model
  End Sub
#End Region

End Class
End Namespace
