Imports System.ComponentModel
Imports System.Windows.Controls
Imports Zalnomex.Extension.iTools.Views.Controls
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' The window that shows a data card on its own (e.g. after a new file or folder was made).
    ''' </summary>
    Public Class DataCardWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainWindow As DataCardWindow

        Private _control As DataCardTabControl
        ''' <summary>
        ''' The data card shown; it is put into the window's layout grid.
        ''' </summary>
        Public Property Control As DataCardTabControl
            Get
                Return _control
            End Get
            Set(value As DataCardTabControl)
                If Object.Equals(_control, value) Then Return
                _control = value
                Dim layout = CType(MainWindow.Content, Grid)
                layout.Children.Clear()
                If _control IsNot Nothing Then layout.Children.Add(_control)
            End Set
        End Property

        Public Sub New(mainWindow As DataCardWindow)
            Me.MainWindow = mainWindow
        End Sub

    End Class
End Namespace
