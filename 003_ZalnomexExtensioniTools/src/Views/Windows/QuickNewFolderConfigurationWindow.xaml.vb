' WPF window code-behind that hands itself to a new view model, binds that view model as the data
' context, and sets the current process as the window's owner.
Imports System.Windows
Imports Zalnomex.Common.Services

''' <summary>
''' Interaktionslogik für QuickNewFolderWindow.xaml
''' </summary>
Namespace Views.Windows
Public Class QuickNewFolderWindow
    Inherits Window

    Public Property ViewModel As ViewModels.QuickNewFolderWindowViewModel


    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.QuickNewFolderWindowViewModel(Me)
        Me.DataContext = ViewModel
        ProcessService.SetCurrentProcessAsWindowOwner(Me)

    End Sub


End Class
End Namespace
