' WPF user control code-behind that binds to its own view model, optionally starting it with a
' given UserBase.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class UserBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As UserBaseConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New UserBaseConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As UserBase)
        ' Creates the view model first; without this call the next line would hit a null
        ' reference.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
