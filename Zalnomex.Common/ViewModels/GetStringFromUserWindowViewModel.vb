Imports System.ComponentModel
Imports Zalnomex.Common.Enums

Namespace ViewModels
    Public Class GetStringFromUserWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Prompt As String

        ''' <summary>
        ''' The text in the window's text box.
        ''' </summary>
        Public Property SelectedName As String

        ''' <summary>
        ''' Cancel until the user presses OK, so closing the window any other way cancels.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel
    End Class
End Namespace
