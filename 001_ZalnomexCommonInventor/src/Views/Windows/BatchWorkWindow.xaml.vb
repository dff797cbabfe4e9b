' Builds the window that runs a batch over a file list. Its view model is given the embedded
' FileListControl and the silent, save and purge flags. The order matters: the components must
' exist before the view model is given FileListControl, and the list is then initialized with the
' admin flag. Closing the window sets the list's StopBatch flag, so a batch in progress is asked
' to stop.
Imports System.Windows

Namespace Views.Windows
Partial Public Class BatchWorkWindow
    Public Property ViewModel As ViewModels.BatchWorkWindowViewModel

    Public Sub New(appSilent As Boolean, saveFile As Boolean, Optional purgeOldVersions As Boolean = False, Optional adminMode As Boolean = False, Optional moveWindowToUpperRightCorner As Boolean = False)
        Me.InitializeComponent()
        ' Makes the Inventor application the owner of this window.
        Services.InventorService.Instance.SetInventorAsWindowOwner(Me)
        Me.ViewModel = New ViewModels.BatchWorkWindowViewModel(Me.FileListControl, appSilent, saveFile, purgeOldVersions)
        Me.DataContext = ViewModel
        Me.FileListControl.Initialize(adminMode)

        If moveWindowToUpperRightCorner Then
            WindowStartupLocation = WindowStartupLocation.Manual
            ' Aligns the window's right edge with the work area's right edge. For example, a
            ' work-area right of 1920 and a Width of 600 gives a Left of 1320.
            Left = SystemParameters.WorkArea.Right - Me.Width
            Top = SystemParameters.WorkArea.Top
        Else
            WindowStartupLocation = WindowStartupLocation.CenterScreen
        End If

        ' Without this handler, closing the window would not set the StopBatch flag.
        AddHandler Me.Closed, (Sub()
                                   Me.FileListControl.ViewModel.StopBatch = True
                               End Sub)
    End Sub
End Class
End Namespace
