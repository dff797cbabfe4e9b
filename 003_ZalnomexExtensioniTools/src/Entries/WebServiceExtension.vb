' Connects the iTools web service commands to the shared web service entry: Load runs the base
' load, then creates the command set.
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Extension.iTools.Commands

Namespace Entries
	Public Class WebServiceExtension
		Inherits Zalnomex.Common.Extension.Entries.WebServiceExtension
		Implements Entry

		Dim WithEvents _commands As WebServiceCommands

		Public Shadows Sub Load(ByRef loader As Object) Implements Entry.Load
			MyBase.Load(loader)

			_commands = New WebServiceCommands
		End Sub

	End Class
End Namespace
