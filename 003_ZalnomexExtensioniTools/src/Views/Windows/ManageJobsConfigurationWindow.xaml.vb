' WPF window code-behind that only creates its view model and binds it as the data context for the
' XAML bindings.
Imports System.Windows

Namespace Views.Windows

''' <summary>
''' iTools manage jobs
''' </summary>
Public Class iToolsManageJobsConfigurationWindow
    Inherits Window

    Public Property ViewModel As ViewModels.iToolsManageJobsConfigurationWindowViewModel

    Public Sub New()

        InitializeComponent()
        ViewModel = New ViewModels.iToolsManageJobsConfigurationWindowViewModel
        Me.DataContext = ViewModel
    End Sub

End Class
End Namespace
