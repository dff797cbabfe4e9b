' Code-behind for a window whose view model is created with the window itself and then serves as
' its data context.
Namespace Views.Windows
Partial Public Class DataCardPropertyCopyWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.DataCardPropertyCopyWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.DataCardPropertyCopyWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
