' Provides a WPF user control for adding scheduled jobs. Its XAML binds to a view model that is
' handed the control itself at construction.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobScheduledAddControl
  Inherits System.Windows.Controls.UserControl

  Public Property ViewModel As JobScheduledAddControlViewModel

  Public Sub New()
    MyBase.New
    Me.InitializeComponent
    Me.ViewModel = New JobScheduledAddControlViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub

End Class
End Namespace
