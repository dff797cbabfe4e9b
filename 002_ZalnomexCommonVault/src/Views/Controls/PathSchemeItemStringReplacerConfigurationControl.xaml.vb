Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeItemStringReplacerConfigurationControl.xaml
''' </summary>
Public Class PathSchemeItemStringReplacerConfigurationControl
Public Property ViewModel As PathSchemeItemStringReplacerConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New PathSchemeItemStringReplacerConfigurationControlViewModel
        ' The XAML bindings resolve against this view model.
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As PathSchemeItemStringReplacer)
        ' Me.New must run first, because it creates the view model that receives the string
        ' replacer item.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
