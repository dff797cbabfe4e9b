' Code-behind for a window bound to a view model that receives the window, created only after the
' XAML is initialized.
Namespace Views.Windows
Partial Public Class DataCardTabAddWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.DataCardTabAddWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.DataCardTabAddWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
