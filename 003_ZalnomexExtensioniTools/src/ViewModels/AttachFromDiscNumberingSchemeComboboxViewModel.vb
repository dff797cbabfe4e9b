Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the file numbering schemes that name the files added from disc.
    ''' </summary>
    Public Class AttachFromDiscNumberingSchemeComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As AttachFromDiscNumberingSchemeCombobox

        Public Sub New(mainControl As AttachFromDiscNumberingSchemeCombobox)
            Me.MainControl = mainControl
            Me.MainControl.NumberingSchemeCombobox.ViewModel.LoadSchemes("FILE")
        End Sub

    End Class
End Namespace
