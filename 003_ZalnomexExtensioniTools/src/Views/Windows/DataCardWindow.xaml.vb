' Code-behind for a window that binds to a view model built with the window passed in as its owner
' reference.
Namespace Views.Windows
Partial Public Class DataCardWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.DataCardWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.DataCardWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
