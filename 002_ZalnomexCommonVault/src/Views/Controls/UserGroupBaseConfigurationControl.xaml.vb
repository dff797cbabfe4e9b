' WPF user control code-behind whose view model is the DataContext and can be preset with a
' UserGroupBase passed to the second constructor.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class UserGroupBaseConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As UserGroupBaseConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New UserGroupBaseConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As UserGroupBase)
        ' Me.New() builds ViewModel before Configuration is written to it.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
