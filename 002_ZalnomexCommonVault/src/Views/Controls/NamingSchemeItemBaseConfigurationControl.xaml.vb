' Binds this user control to a view model that is given the control itself. The overload also puts
' a supplied base model into the view model's Configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemBaseConfigurationControl
    Inherits UserControl

    Public Property ViewModel As NamingSchemeItemBaseConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemBaseConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemBase)
        ' Delegating first means the view model exists when Configuration is set; assigning it
        ' earlier would dereference Nothing.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
