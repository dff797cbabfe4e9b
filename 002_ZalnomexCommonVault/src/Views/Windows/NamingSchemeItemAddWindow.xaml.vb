' Code-behind for a dialog that builds its XAML interface and then attaches a
' NamingSchemeItemAddWindowViewModel, which receives the window itself and also acts as the data
' context.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.NamingSchemeItemAddWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class NamingSchemeItemAddWindow

        '''-----------------------------------------------------------------------------
        Public ViewModel As NamingSchemeItemAddWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' ViewModel is a public field, so it cannot be the target of a WPF binding path; after
            ' InitializeComponent, XAML reaches the same instance through DataContext.
            Me.ViewModel = New NamingSchemeItemAddWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
