Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Lists the data card values that can be copied; the rows selected in the grid are the ones
    ''' to copy.
    ''' </summary>
    Public Class DataCardPropertyCopyControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardPropertyCopyControl

        Public Property Configuration As New ObservableCollection(Of DataCardPropertyCopy)

        Public Property SelectedDataCardPropertyCopys As IEnumerable(Of DataCardPropertyCopy) = Enumerable.Empty(Of DataCardPropertyCopy)()

        Public Sub New(mainControl As DataCardPropertyCopyControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
