' Code-behind for a WPF control that creates its view model with a reference back to itself and
' sets it as the data context. Mouse-wheel previews from its list scroll viewer go to a shared
' handler.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows

Namespace Views.Controls
Partial Public Class ListBinderConfigurationControl


    Public Property ViewModel As ViewModels.ListBinderConfigurationControlViewModel
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ViewModels.ListBinderConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' Wired from XAML; the sender and event args are passed on unchanged to the shared service
    ''' handler.
    ''' </summary>
    Private Sub ListViewScrollViewer_PreviewMouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        Zalnomex.Common.Services.ProcessService.ListViewScrollViewer_PreviewMouseWheel(sender, e)
    End Sub

End Class
End Namespace
