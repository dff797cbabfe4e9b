Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemStaticConfigurationControl
    Inherits UserControl

    ''' <summary>
    ''' A later assignment of another instance is not reflected in DataContext, which keeps the
    ''' instance created in the parameterless constructor.
    ''' </summary>
    Public Property ViewModel As NamingSchemeItemStaticConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemStaticConfigurationControlViewModel
        ' Bindings in the XAML use this instance as their source, the same one exposed by
        ' ViewModel.
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemStatic)
        ' ViewModel comes from the chained constructor; only after that can Configuration be
        ' assigned.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
