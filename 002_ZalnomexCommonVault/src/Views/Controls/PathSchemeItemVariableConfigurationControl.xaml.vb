Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeItemVariableConfigurationControl.xaml
''' </summary>
Public Class PathSchemeItemVariableConfigurationControl

    Public Property ViewModel As PathSchemeItemVariableConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New PathSchemeItemVariableConfigurationControlViewModel
        ' The XAML bindings resolve against this view model.
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As PathSchemeItemVariable)
        ' Me.New must run first, because it creates the view model that receives the variable
        ' item.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
