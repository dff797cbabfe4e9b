' Connects the iTools Inventor commands to the shared Inventor entry: Load runs the base load,
' then exposes a new command set.
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Extension.iTools.Commands

Namespace Entries

	Public Class Inventor
		Inherits Zalnomex.Common.Extension.Entries.Inventor
		Implements Entry

		Public Property Commands As InventorCommands

#Region "Load"
		Public Shadows Sub Load(ByRef loader As Object) Implements Entry.Load
			MyBase.Load(loader)

			Commands = New InventorCommands
		End Sub
#End Region
	End Class
End Namespace
