Imports System.Windows
Imports Zalnomex.Common.ViewModels

Namespace Views.Windows
    ''' <summary>
    ''' Asks the user for one line of text.
    ''' </summary>
    Partial Public Class GetStringFromUserWindow
        Inherits Window

        Public Property ViewModel As GetStringFromUserWindowViewModel

        Public Sub New(prompt As String)
            InitializeComponent()
            ViewModel = New GetStringFromUserWindowViewModel With {.Prompt = prompt}
            ' The window's XAML bindings resolve against this view model, so the prompt and the
            ' typed text reach it only once DataContext is set.
            DataContext = ViewModel
        End Sub

        Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs)
            ' Set before Close, so whoever reads ViewModel.DialogResult after the window has
            ' closed sees OK.
            ViewModel.DialogResult = Enums.DialogResult.OK
            Close()
        End Sub

        Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs)
            ViewModel.DialogResult = Enums.DialogResult.Cancel
            Close()
        End Sub
    End Class
End Namespace
