Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class NamingSchemeItemAttachmentNameConfigurationControl
    Inherits UserControl

    ''' <summary>
    ''' Set once by the constructor. Assigning a different instance later leaves DataContext
    ''' pointing at the original view model.
    ''' </summary>
    Public Property ViewModel As NamingSchemeItemAttachmentNameConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New NamingSchemeItemAttachmentNameConfigurationControlViewModel
        ' Bindings declared in the XAML resolve against this view model, which is the same
        ' instance exposed through ViewModel.
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As NamingSchemeItemAttachmentName)
        ' The parameterless constructor runs first, creating ViewModel, so assigning Configuration
        ' does not meet Nothing.
        Me.New()
        Me.ViewModel.Configuration = model

    End Sub

End Class
End Namespace
