' Connects the iTools Vault Explorer commands to the shared Vault Explorer entry: Load runs the
' base load, then creates the command set.
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Extension.iTools.Commands

Namespace Entries

	Public Class VaultExplorer
		Inherits Zalnomex.Common.Extension.Entries.VaultExplorer
		Implements Entry

		Dim WithEvents _commands As VaultExplorerCommands

#Region "Load"
		Public Shadows Sub Load(ByRef loader As Object) Implements Entry.Load
			MyBase.Load(loader)

			_commands = New VaultExplorerCommands
		End Sub
#End Region
	End Class
End Namespace
