' Property grid control that owns a view model bound as its data context. Initialize fills the
' grid from a given Vault entity, and mouse-wheel scrolling of its list is passed on to a shared
' service.
Imports System.Windows.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports System.Windows.Input
Imports Zalnomex.Common.Services

Namespace Views.Controls
    ''' <summary>
    ''' Interaction logic for EntityPropertyDataGrid.xaml
    ''' </summary>
    Partial Public Class EntityPropertyDataGrid
        Inherits UserControl

        Public Property ViewModel As ViewModels.EntityPropertyDataGridViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.EntityPropertyDataGridViewModel
            DataContext = ViewModel
        End Sub

        Public Sub Initialize(parentEntity As IEntity)
            ' Delegates to the view model's LoadProperties; the relations control also calls
            ' LoadProperties directly instead of going through this method.
            ViewModel.LoadProperties(parentEntity)
        End Sub

        Private Sub ListViewScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
            ' Forwards sender and event arguments unchanged to the shared ProcessService handler.
            ProcessService.ListViewScrollViewer_PreviewMouseWheel(sender, e)
        End Sub
    End Class

End Namespace
