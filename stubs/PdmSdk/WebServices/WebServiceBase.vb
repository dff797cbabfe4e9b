' Stand-in for the PDM system's server/web services: what all services share.
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>A web service of a manager: it acts on the manager's store for the manager's session.</summary>
	Public MustInherit Class WebServiceBase
		Implements IWebService

		Friend Sub New(manager As WebServiceManager)
			WebServiceManager = manager
		End Sub

		Public ReadOnly Property WebServiceManager As WebServiceManager Implements IWebService.WebServiceManager

		Public ReadOnly Property Session As Session Implements IWebService.Session
			Get
				Return WebServiceManager.WebServiceCredentials.Session
			End Get
		End Property

		''' <summary>Where the service lives: the store folder, as a URI.</summary>
		Public ReadOnly Property Url As String
			Get
				Return New Uri(IO.Path.Combine(Store.Folder, Me.GetType().Name)).AbsoluteUri
			End Get
		End Property

		Friend ReadOnly Property Store As VaultStore
			Get
				Return WebServiceManager.Store
			End Get
		End Property

		Friend ReadOnly Property UserId As Long
			Get
				Return Session.User.Id
			End Get
		End Property

	End Class

End Namespace
