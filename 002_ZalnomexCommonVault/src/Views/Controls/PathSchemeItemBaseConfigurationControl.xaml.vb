Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
''' <summary>
''' Interaction logic for PathSchemeItemBaseConfigurationControl.xaml
''' </summary>
Public Class PathSchemeItemBaseConfigurationControl

    Public Property ViewModel As PathSchemeItemBaseConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New PathSchemeItemBaseConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As PathSchemeItemBase)
        ' Me.New must run first, because it creates the view model that receives the model.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub
End Class
End Namespace
