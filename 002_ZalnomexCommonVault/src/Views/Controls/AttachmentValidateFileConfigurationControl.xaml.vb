' WPF user control that creates its view model, passing a reference to itself, and makes that view
' model its binding context; the second constructor then loads an AttachmentValidatorFile into it.
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class AttachmentValidateFileConfigurationControl
    Inherits UserControl
    Implements IComponentConnector
    Public Property ViewModel As AttachmentValidatorFileConfigurationControlViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New AttachmentValidatorFileConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub
    Public Sub New(model As AttachmentValidatorFile)
        ' Must run first so ViewModel is not Nothing on the next line.
        MyClass.New()
        ViewModel.Configuration = model
    End Sub

End Class
End Namespace
