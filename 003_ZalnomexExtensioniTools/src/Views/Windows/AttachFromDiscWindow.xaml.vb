Namespace Views.Windows
Partial Public Class AttachFromDiscWindow

#Region " Properties "
  Public Property ViewModel As ViewModels.AttachFromDiscWindowViewModel
#End Region

#Region " Constructor "
  Public Sub New()

    Me.InitializeComponent()

    ' The view model gets this window after InitializeComponent, so the named folder, numbering
    ' scheme and category controls already exist.
    Me.ViewModel = New ViewModels.AttachFromDiscWindowViewModel(Me)
    Me.DataContext = Me.ViewModel
    ' The view model handles its own PropertyChanged, so this subscription must follow its
    ' creation.
    AddHandler Me.ViewModel.PropertyChanged, AddressOf Me.ViewModel.SelectControlPropertyChanged

    'Set the main window process as the owner window of this window.
    Common.Services.ProcessService.SetCurrentProcessAsWindowOwner(Me)

  End Sub
#End Region

End Class
End Namespace
