' Base for command classes: construction takes the shared explorer instance, builds a fill-docked
' WPF host and subscribes to the loader's log-on event. On each log-on a vault service is built
' from the loader's application; any failure appears as an error dialog.
Imports System.Windows
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Resources.Views.Controls
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils

Namespace Commands
Public MustInherit Class VaultExplorerCommandsBase

    Public Sub New()
        VaultExplorer = VaultExplorer.Instance
        HostControl = New WpfHostControl With {.Dock = System.Windows.Forms.DockStyle.Fill}
        AddHandler VaultExplorer.Loader.OnLogOn, AddressOf OnLogOn
    End Sub

    Private Sub OnLogOn()
        Try
            VaultService = New VaultService(VaultExplorer.Loader.Application)
            ' A startup vault set before log-on is kept; only a null, empty or whitespace value
            ' takes the connected vault.
            If String.IsNullOrWhiteSpace(StartupVault) Then StartupVault = VaultService.Connection.Vault
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    Public Sub ShowException(exception As Exception)
        MessageBox.Show(exception.Message.ToErrorDescription, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    Public Property VaultService As VaultService

    Public Property VaultExplorer As VaultExplorer

    Public Property HostControl As WpfHostControl

    Public Property StartupVault As String
End Class
End Namespace
