' Code-behind for a dialog that builds its XAML interface, then gives a
' JobGroupConfigurationWindowViewModel both a reference to the window and the role of data
' context.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.JobGroupConfigurationWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class JobGroupConfigurationWindow

        '''-----------------------------------------------------------------------------
        Public Property ViewModel As JobGroupConfigurationWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' Created only after InitializeComponent, so the window instance passed in already
            ' holds its XAML-defined elements; changing the ViewModel property afterwards does not
            ' update DataContext, so both must be reassigned together.
            Me.ViewModel = New JobGroupConfigurationWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
