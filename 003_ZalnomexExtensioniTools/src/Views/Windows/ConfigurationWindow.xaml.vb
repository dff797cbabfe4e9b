' WPF window code-behind that passes itself to its view model, binds that view model, and prepares
' the window to be opened from a Windows Forms process.
Imports System.Windows.Forms.Integration
Imports Zalnomex.Common.Services

Namespace Views.Windows
''' <summary>
''' iTools configuration
''' </summary>
Public Class iToolsConfigurationWindow
    Inherits System.Windows.Window

    Public Property ViewModel As ViewModels.iToolsConfigurationWindowViewModel

    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.iToolsConfigurationWindowViewModel(Me)
        Me.DataContext = ViewModel
        ProcessService.SetCurrentProcessAsWindowOwner(Me)
        ' Lets this modeless WPF window receive keyboard input that arrives through the Windows
        ' Forms message loop.
        ElementHost.EnableModelessKeyboardInterop(Me)

    End Sub

End Class
End Namespace
