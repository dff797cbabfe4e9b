' Code-behind for a dialog that builds its XAML interface and then creates a
' LifeCycleChangeActionAddWindowViewModel bound to it; the view model receives this window
' instance, and the same instance is set as the data context.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.LifeCycleChangeActionAddWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class LifeCycleChangeActionAddWindow

        '''-----------------------------------------------------------------------------
        Public ViewModel As LifeCycleChangeActionAddWindowViewModel

        '''-----------------------------------------------------------------------------
        Public Sub New()

            InitializeComponent()

            ' Runs after InitializeComponent so the window handed over already contains its named
            ' elements; the public ViewModel field and DataContext point to one object, and
            ' reassigning only one would leave them out of step.
            Me.ViewModel = New LifeCycleChangeActionAddWindowViewModel(Me)
            Me.DataContext = Me.ViewModel

        End Sub

    End Class

End Namespace
