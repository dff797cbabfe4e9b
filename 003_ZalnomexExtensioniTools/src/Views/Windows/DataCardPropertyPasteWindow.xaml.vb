' Code-behind for a window that loads its XAML and binds it to a view model constructed with a
' reference to the window.
Namespace Views.Windows
Partial Public Class DataCardPropertyPasteWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.DataCardPropertyPasteWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.DataCardPropertyPasteWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
