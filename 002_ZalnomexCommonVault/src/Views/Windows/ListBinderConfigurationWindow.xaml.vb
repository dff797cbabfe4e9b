' Code-behind for a dialog that hosts a ListBinderConfigurationControl, turns on that control's
' cancel and save-and-close buttons, and then passes the finished window to ProcessService to
' assign its owner.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.ListBinderConfigurationWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class ListBinderConfigurationWindow

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()
            ' The embedded control is created by InitializeComponent, so its view model can only
            ' be changed after that call; this window sets no DataContext of its own.
            ListBinderConfigurationControl.ViewModel.CancelButtonVisible = True
            ListBinderConfigurationControl.ViewModel.SaveAndCloseButtonVisible = True

            ' Called last, once the window and its control are fully set up.
            ProcessService.SetCurrentProcessAsWindowOwner(Me)

        End Sub

    End Class

End Namespace
