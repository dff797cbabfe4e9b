' Hides Vault Explorer commands listed in the active local profile unless the current machine or
' Windows user is exempt. For each command, the active groups it names are found first, then the
' active computers and users that are members of those groups. A command stays visible if either
' name matches a member's display name; otherwise the loader hides it.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.Views.Windows
Imports Zalnomex.Loader.Vault
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Extension.iTools.ViewModels
Imports Zalnomex.Extension.iTools.Commands
Imports Zalnomex.Common
Imports System.Drawing

Namespace Commands
Partial Public Class VaultExplorerCommands: Inherits VaultExplorerCommandsBase
#Region "Private Methods"
    Private Sub CreateHiddenCommands()

        ' A list with more than 100 entries is emptied here, so the loop then runs zero times and
        ' no command is hidden; a list of exactly 100 is still processed.
        If Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.CommandsConfiguration.VaultExplorerHiddenCommands.Count > 100 Then
            Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.CommandsConfiguration.VaultExplorerHiddenCommands.Clear()
        End If

        For Each hiddenCommand As VaultExplorerHiddenCommandBase In Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.CommandsConfiguration.VaultExplorerHiddenCommands

            ' A group counts only if it is active and its Id is in the command's list. An empty id
            ' list yields no groups, so nothing can exempt the machine or user.
            Dim enabledComputerGroups As ComputerGroupBase() = Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.ComputerGroups.OfType(Of ComputerGroupBase).Where(Function(g As ComputerGroupBase) g.IsActive AndAlso hiddenCommand.EnabledComputerGroupIds.Any(Function(c As String) c = g.Id)).ToArray()
            Dim enabledUserGroups As UserGroupBase() = Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.UserGroups.OfType(Of UserGroupBase).Where(Function(g As UserGroupBase) g.IsActive AndAlso hiddenCommand.EnabledUserGroupIds.Any(Function(c As String) c = g.Id)).ToArray()

            'Then user and computer are member of an enabled group
            Dim enabledComputers As ComputerBase() = Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.Computers.OfType(Of ComputerBase).Where(Function(c As ComputerBase) c.IsActive AndAlso enabledComputerGroups.Any(Function(g As ComputerGroupBase) g.ComputerMemberIds.Any(Function(id As String) id = c.Id))).ToArray()
            ' A user or computer counts only if it is active and listed in the member ids of at
            ' least one group found above.
            Dim enabledUsers As UserBase() = Services.ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.Users.OfType(Of UserBase).Where(Function(u As UserBase) u.IsActive AndAlso enabledUserGroups.Any(Function(g As UserGroupBase) g.UserMemberIds.Any(Function(id As String) id = u.Id))).ToArray()
            'Or just one of them has the current computer/user
            If Not enabledComputers.Any(Function(x) x.DisplayName = Environment.MachineName) Then
                ' The command is hidden only when both checks fail. For example, an unlisted
                ' machine with a listed user keeps it visible.
                If Not enabledUsers.Any(Function(x) x.DisplayName = Environment.UserName) Then
                    VaultExplorer.Loader.AddHiddenCommand(hiddenCommand.DisplayName, Entries.VaultExplorer.Instance)
                End If
            End If

        Next

    End Sub
#End Region

End Class
End Namespace
