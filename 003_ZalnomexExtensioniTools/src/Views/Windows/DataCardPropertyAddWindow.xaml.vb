' Code-behind for a window that loads its XAML, then binds to a view model that holds a reference
' back to the window.
Namespace Views.Windows
Partial Public Class DataCardPropertyAddWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.DataCardPropertyAddWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.DataCardPropertyAddWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
