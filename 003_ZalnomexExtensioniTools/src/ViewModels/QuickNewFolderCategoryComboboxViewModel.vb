Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the folder categories of a new folder; the default category is preselected.
    ''' </summary>
    Public Class QuickNewFolderCategoryComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As QuickNewFolderCategoryCombobox

        Public Sub New(mainControl As QuickNewFolderCategoryCombobox)
            Me.MainControl = mainControl
            Me.MainControl.CategoryCombobox.ViewModel.LoadCategories("FLDR")
        End Sub

    End Class
End Namespace
