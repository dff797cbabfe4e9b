' WPF user control code-behind binding to its own view model, which the second constructor starts
' with a given SynchronizationFile.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Partial Public Class SynchronizationFileConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As SynchronizationFileConfigurationControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New SynchronizationFileConfigurationControlViewModel
        Me.DataContext = Me.ViewModel

    End Sub

    Public Sub New(model As SynchronizationFile)
        ' Delegating to the parameterless constructor guarantees ViewModel is not Nothing before
        ' Configuration is assigned.
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
