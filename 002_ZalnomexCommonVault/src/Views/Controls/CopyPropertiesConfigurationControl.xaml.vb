Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class CopyPropertiesConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As CopyPropertiesConfigurationControlViewModel

    ''' <summary>
    ''' InitializeComponent runs before the view model is created, so the control handed to it
    ''' already has its layout.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New CopyPropertiesConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub

End Class
End Namespace
