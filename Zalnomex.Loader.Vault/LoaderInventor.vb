Imports Inventor
Imports Zalnomex.Extension.Services

Namespace Zalnomex.Loader.Vault
	''' <summary>
	''' The add-in Inventor loads. On activation it makes the Inventor service over the application of
	''' its site (with its environment, this add-in and the extension service), creates the extensions'
	''' Inventor entries and hands them itself; on deactivation it lets go of them.
	''' </summary>
	Public Class LoaderInventor
		Implements ApplicationAddInServer

		Public ReadOnly Property Entries As New List(Of Common.Extension.Entries.Inventor)

		Public Property ExtensionService As ExtensionService

		Public Property InventorService As Common.Inventor.Services.InventorService

		Public Sub Activate(addInSiteObject As ApplicationAddInSite, firstTime As Boolean) Implements ApplicationAddInServer.Activate
			ExtensionService = New ExtensionService()
			InventorService = New Common.Inventor.Services.InventorService(addInSiteObject.Application, Me, ExtensionService)
			For Each entry In Functions.CreateEntries(Of Common.Extension.Entries.Inventor)()
				DirectCast(entry, Common.Extension.Entries.Entry).Load(Me)
				Entries.Add(entry)
			Next
		End Sub

		Public Sub Deactivate() Implements ApplicationAddInServer.Deactivate
			Entries.Clear()
			InventorService = Nothing
		End Sub

	End Class
End Namespace
