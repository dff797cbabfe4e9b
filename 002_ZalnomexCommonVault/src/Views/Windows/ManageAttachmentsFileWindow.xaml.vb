' Code-behind for a dialog that builds its XAML interface, then creates a
' ManageAttachmentsFileWindowViewModel that receives the window itself and becomes the data
' context for the window's bindings.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.ManageAttachmentsFileWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class ManageAttachmentsFileWindow

        '''-----------------------------------------------------------------------------
        Public Property ViewModel As ManageAttachmentsFileWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' Built after InitializeComponent, so the window passed in already contains its XAML
            ' elements; DataContext is assigned separately from the ViewModel property, so
            ' replacing the property later would not rebind the view.
            Me.ViewModel = New ManageAttachmentsFileWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
