Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the file numbering schemes that name a new file. They are loaded at once, so a
    ''' caller can preselect a scheme by name right after the window is built.
    ''' </summary>
    Public Class QuickNewFileNumberingSchemeComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As QuickNewFileNumberingSchemeCombobox

        Public Sub New(mainControl As QuickNewFileNumberingSchemeCombobox)
            Me.MainControl = mainControl
            Me.MainControl.NumberingSchemeCombobox.ViewModel.LoadSchemes("FILE")
        End Sub

    End Class
End Namespace
