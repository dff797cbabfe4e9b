Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeItemStaticConfigurationControl.xaml
''' </summary>
Public Class PathSchemeItemStaticConfigurationControl
Public Property ViewModel As PathSchemeItemStaticConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New PathSchemeItemStaticConfigurationControlViewModel
        ' The XAML bindings resolve against this view model.
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As PathSchemeItemStatic)
        ' Me.New must run first, because it creates the view model that receives the static item.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
