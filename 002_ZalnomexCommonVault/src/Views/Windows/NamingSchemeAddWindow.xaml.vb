' Code-behind for a dialog that builds its XAML interface and then attaches a
' NamingSchemeAddWindowViewModel, passing the window into it and using it as the data context.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.NamingSchemeAddWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class NamingSchemeAddWindow

        '''-----------------------------------------------------------------------------
        Public Property ViewModel As NamingSchemeAddWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' Created after InitializeComponent so the window handed over already holds its
            ' elements; the ViewModel property does not drive DataContext, so updating one without
            ' the other would leave the bindings on the old instance.
            Me.ViewModel = New NamingSchemeAddWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
