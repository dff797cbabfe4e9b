Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Lists the copied values against the current ones; the rows selected in the grid are the
    ''' ones to paste.
    ''' </summary>
    Public Class DataCardPropertyPasteControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardPropertyPasteControl

        Public Property Configuration As New ObservableCollection(Of DataCardPropertyPaste)

        Public Property SelectedDataCardPropertyPastes As IEnumerable(Of DataCardPropertyPaste) = Enumerable.Empty(Of DataCardPropertyPaste)()

        Public Sub New(mainControl As DataCardPropertyPasteControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
