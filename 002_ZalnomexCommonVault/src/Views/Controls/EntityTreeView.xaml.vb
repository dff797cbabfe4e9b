' Entity tree control that creates its own EntityTreeViewViewModel and binds to it. Containers
' such as the relations control reach the tree's data through the public ViewModel property.
Imports System.Windows.Controls

Namespace Views.Controls
    ''' <summary>
    ''' Interaction logic for EntityTreeView.xaml
    ''' </summary>
    Partial Public Class EntityTreeView
        Inherits UserControl
        Public Property ViewModel As ViewModels.EntityTreeViewViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.EntityTreeViewViewModel
            DataContext = ViewModel
        End Sub

        Private Sub SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
        End Sub
    End Class
End Namespace
