' Code-behind for a dialog window whose constructor first builds the XAML interface, then creates
' a FilePathConfigurationWindowViewModel and makes it the binding source for every binding in that
' interface.
Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.FilePathConfigurationWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class FilePathConfigurationWindow

        '''-----------------------------------------------------------------------------
        Public Property ViewModel As ViewModels.FilePathConfigurationWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' The view model is built without arguments, so it holds no reference back to this
            ' window; the ViewModel property and DataContext are set separately, and reassigning
            ' the property later would not rebind the view.
            Me.ViewModel = New ViewModels.FilePathConfigurationWindowViewModel()
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
