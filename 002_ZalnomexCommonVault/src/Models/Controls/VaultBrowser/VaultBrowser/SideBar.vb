' Holds which sidebar kind applies, starting at the Data value of the Sidebar enum.
Namespace Models.Controls.VaultBrowser.VaultBrowser
    Public Class SideBar
        Public [Type] As Zalnomex.Common.Vault.Enums.Sidebar = Zalnomex.Common.Vault.Enums.Sidebar.Data
    End Class
End Namespace
