Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeConfigurationControl.xaml
''' </summary>
Public Class PathSchemeConfigurationControl

    Public Property ViewModel As PathSchemeConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ViewModel = New PathSchemeConfigurationControlViewModel
        ' DataContext is set only after the view model exists, so the XAML bindings resolve
        ' against it.
        Me.DataContext = ViewModel
    End Sub

End Class
End Namespace
