' WPF window code-behind that binds a view model holding a reference to the window; a second
' constructor also seeds that view model with a template folder and initial folder strings.
Imports System.Windows
Imports Zalnomex.Common.Services
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Extension.iTools.Views

''' <summary>
''' Interaktionslogik für QuickNewFileConfigurationWindow.xaml
''' </summary>
Namespace Views.Windows
Public Class QuickNewFileWindow
    Inherits Window

    Public Property ViewModel As ViewModels.QuickNewFileWindowViewModel


    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.QuickNewFileWindowViewModel(Me)
        Me.DataContext = ViewModel
        ProcessService.SetCurrentProcessAsWindowOwner(Me)

    End Sub

    Public Sub New(templateFolder As Folder, initialFolders As IEnumerable(Of String))
        ' Chaining to the parameterless constructor ensures the view model exists before
        ' Initialize is called on it.
        Me.New()
        ViewModel.Initialize(templateFolder, initialFolders)

    End Sub

End Class
End Namespace
