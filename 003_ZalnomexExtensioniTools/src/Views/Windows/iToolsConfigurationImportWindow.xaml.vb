' Code-behind for a window that initializes its XAML, then creates a view model given the window
' and uses it as data context.
Namespace Views.Windows
Partial Public Class iToolsConfigurationImportWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.iToolsConfigurationImportWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    Me.ViewModel = New ViewModels.iToolsConfigurationImportWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
