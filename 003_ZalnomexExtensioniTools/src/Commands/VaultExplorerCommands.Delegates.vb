' Declares a handler signature taking a quick project by reference, so handlers can replace it,
' plus a before-or-after flag.
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models

Namespace Commands
Partial Public Class VaultExplorerCommands
    Inherits VaultExplorerCommandsBase
    Delegate Sub OnQuickProjectEventHandler(ByRef quickProject As QuickProjectBase, ByVal beforeOrAfter As BeforeOrAfter)
End Class
End Namespace
