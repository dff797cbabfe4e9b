Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
''' <summary>
''' Interaction logic for QuickNewBaseConfigurationControl.xaml
''' </summary>
Public Class QuickNewBaseConfigurationControl
    Public Property ViewModel As QuickNewBaseConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New QuickNewBaseConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As QuickNewBase)
        ' Me.New must run first, because it creates the view model that receives the quick new
        ' template.
        Me.New
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
