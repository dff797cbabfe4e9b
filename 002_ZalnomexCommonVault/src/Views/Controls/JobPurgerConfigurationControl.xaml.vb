' Code-behind that builds the XAML, creates a view model that receives this control, sets it as
' DataContext, and optionally loads a configuration model.
Option Explicit On
Option Infer Off


Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobPurgerConfigurationControl.xaml
''' </summary>
Partial Public Class JobPurgerConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobPurgerConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ' The view model gets this control only after InitializeComponent has built its content.
        ViewModel = New JobPurgerConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel
    End Sub
    Public Sub New(model As Models.JobPurger)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
