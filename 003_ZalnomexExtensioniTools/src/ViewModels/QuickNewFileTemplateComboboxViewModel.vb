Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Holds the template picker of "New file". The templates are added by the window
    ''' (QuickNewFileWindowViewModel.Initialize) or by the caller.
    ''' </summary>
    Public Class QuickNewFileTemplateComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As QuickNewFileTemplateCombobox

        Public Sub New(mainControl As QuickNewFileTemplateCombobox)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
