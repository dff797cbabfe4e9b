Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the file categories of a new file. They are loaded at once, so a caller can
    ''' preselect a category right after the window is built.
    ''' </summary>
    Public Class QuickNewFileCategoryComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As QuickNewFileCategoryCombobox

        Public Sub New(mainControl As QuickNewFileCategoryCombobox)
            Me.MainControl = mainControl
            Me.MainControl.CategoryCombobox.ViewModel.LoadCategories("FILE")
        End Sub

    End Class
End Namespace
