' Code-behind that builds the XAML, binds a fresh view model, and in the overload passes a
' configuration model to it.
Option Explicit On
Option Infer Off

Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobQueuerBaseConfigurationControl.xaml
''' </summary>
Partial Public Class JobQueuerBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobQueuerBaseConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobQueuerBaseConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobQueuerBase)
        ' Ensures the view model exists before its Configuration is set.
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
