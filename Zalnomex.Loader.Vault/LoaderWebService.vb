Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Extension.Entries

Namespace Zalnomex.Loader.Vault
	''' <summary>
	''' The web-service extension the server loads. On load it creates the extensions' server
	''' entries; their command sets register their handlers with the server's events.
	''' </summary>
	Public Class LoaderWebService
		Implements IWebServiceExtension

		Public ReadOnly Property Entries As New List(Of WebServiceExtension)

		Public Sub OnLoad() Implements IWebServiceExtension.OnLoad
			For Each entry In Functions.CreateEntries(Of WebServiceExtension)()
				DirectCast(entry, Entry).Load(Me)
				Entries.Add(entry)
			Next
		End Sub

	End Class
End Namespace
