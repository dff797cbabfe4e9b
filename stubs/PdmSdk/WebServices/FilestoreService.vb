' Stand-in for the PDM system's server/web services: the file store service (file contents behind tickets).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>
	''' File contents. A ticket (ByteArray) names a content file of the store: UploadFile gives one for new bytes
	''' (to pass to AddUploadedFile or CheckinUploadedFile), CheckoutFile and GetDownloadTicketsByFileIds give one
	''' for a version's content, DownloadFile returns the bytes a ticket names.
	''' </summary>
	Public Class FilestoreService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function UploadFile(content As Byte()) As ByteArray
			Return Store.AddContent(content, Nothing)
		End Function

		Public Function DownloadFile(ticket As ByteArray) As Byte()
			Dim contentId = VaultStore.ContentIdOf(ticket?.Bytes)
			Store.Read(Function(d) d.ContentById(contentId))
			Return IO.File.ReadAllBytes(Store.ContentPath(contentId))
		End Function

		''' <summary>
		''' Copies a content and writes the requested properties into the copy; returns the copy's ticket (as
		''' bytes). writeResults lists the monikers written.
		''' </summary>
		Public Function CopyFile(ticket As Byte(), extension As String, allowSync As Boolean, writeRequests As PropWriteRequests, ByRef writeResults As PropWriteResults) As Byte()
			Dim contentId = VaultStore.ContentIdOf(ticket)
			Dim source = Store.Read(Function(d) d.ContentById(contentId))
			Dim props = New Dictionary(Of String, Object)(source.Props)
			Dim requests = If(writeRequests?.Requests, {})
			For Each request In requests
				If Not props.ContainsKey(request.Moniker) AndAlso Not request.CanCreate Then Continue For
				props(request.Moniker) = request.Val
			Next
			writeResults = New PropWriteResults With {.Moniker = requests.Where(Function(r) props.ContainsKey(r.Moniker)).Select(Function(r) r.Moniker).ToArray()}
			Return Store.AddContent(IO.File.ReadAllBytes(Store.ContentPath(contentId)), props).Bytes
		End Function

	End Class

End Namespace
