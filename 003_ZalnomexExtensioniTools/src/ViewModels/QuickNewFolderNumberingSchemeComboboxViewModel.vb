Imports System.ComponentModel
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the folder numbering schemes that name a new folder. With no scheme selected the
    ''' name is asked from the user.
    ''' </summary>
    Public Class QuickNewFolderNumberingSchemeComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As QuickNewFolderNumberingSchemeCombobox

        ''' <summary>
        ''' The XAML hands this to the scheme combobox as its DataContext, so the combobox keeps
        ''' its own view model.
        ''' </summary>
        Public ReadOnly Property NumberingSchemeViewModel As NumberingSchemeComboboxViewModel
            Get
                Return MainControl.NumberingSchemeCombobox.ViewModel
            End Get
        End Property

        Public Sub New(mainControl As QuickNewFolderNumberingSchemeCombobox)
            Me.MainControl = mainControl
            Me.MainControl.NumberingSchemeCombobox.ViewModel.LoadSchemes("FLDR")
        End Sub

    End Class
End Namespace
