Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
''' <summary>
''' Interaction logic for QuickProcessBaseConfigurationControl.xaml
''' </summary>
Public Class QuickProcessBaseConfigurationControl
    Public Property ViewModel As QuickProcessBaseConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New QuickProcessBaseConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

    Public Sub New(model As QuickProcessBase)
        ' Me.New must run first, because it creates the view model that receives the quick
        ' process.
        Me.New
        Me.ViewModel.Configuration = model
    End Sub
End Class
End Namespace
