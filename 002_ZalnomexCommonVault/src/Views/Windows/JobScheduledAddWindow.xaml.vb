' Code-behind for a dialog that builds its XAML interface and attaches a
' JobScheduledAddWindowViewModel, which is given the window itself and becomes the source for the
' window's bindings.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.JobScheduledAddWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class JobScheduledAddWindow

        '''-----------------------------------------------------------------------------
        Public ViewModel As JobScheduledAddWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' ViewModel is a field, not a property, so it is readable from code but not bindable
            ' by path; XAML reaches the same instance only through DataContext.
            Me.ViewModel = New JobScheduledAddWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
