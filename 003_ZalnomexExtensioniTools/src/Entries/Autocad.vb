' Connects the iTools AutoCAD commands to the shared AutoCAD entry: Load runs the base load, then
' creates the command set.
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Extension.iTools.Commands

Namespace Entries

	Public Class Autocad
		Inherits Zalnomex.Common.Extension.Entries.Autocad
		Implements Entry

		Dim WithEvents _commands As AutocadCommands

#Region "Load"
		Public Shadows Sub Load(ByRef loader As Object) Implements Entry.Load
			MyBase.Load(loader)

			_commands = New AutocadCommands
		End Sub
#End Region
	End Class
End Namespace
