' Code-behind for an entity list control that creates its own view model and binds the control to
' it.
Imports System.Windows
Imports System.Windows.Controls

Namespace Views.Controls
    ''' <summary>
    ''' Interaction logic for EntityListView.xaml
    ''' </summary>
    Partial Public Class EntityListView
        Inherits UserControl
        Public Property ViewModel As ViewModels.EntityListViewViewModel
        Public Sub New()
            InitializeComponent()
            ' The view model is given this control instance as its constructor argument.
            ViewModel = New ViewModels.EntityListViewViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

    End Class
End Namespace
