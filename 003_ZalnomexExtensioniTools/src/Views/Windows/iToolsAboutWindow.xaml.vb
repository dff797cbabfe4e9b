' WPF window code-behind that creates its view model and binds it as the data context.
Imports System.Windows

Namespace Views.Windows
Public Class iToolsAboutWindow
    Inherits Window

    Public Property ViewModel As ViewModels.iToolsAboutWindowViewModel


    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.iToolsAboutWindowViewModel()
        Me.DataContext = ViewModel

    End Sub


End Class
End Namespace
