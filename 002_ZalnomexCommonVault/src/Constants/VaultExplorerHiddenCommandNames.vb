' Holds one hidden command configuration name, equal to its member name.
Namespace Constants
    Public Class VaultExplorerHiddenCommandNames
        Public Const VaultExplorerHiddenCommandBase As String = "VaultExplorerHiddenCommandBase"
    End Class
End Namespace
