Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows

Namespace Views.Controls
Partial Public Class SetPropertiesConfigurationControl

    Public Property ViewModel As ViewModels.SetPropertiesConfigurationControlViewModel
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ViewModels.SetPropertiesConfigurationControlViewModel(Me)
        ' The view model gets this control before it becomes the DataContext, so bindings start
        ' against a fully built instance.
        Me.DataContext = ViewModel
    End Sub

End Class
End Namespace
