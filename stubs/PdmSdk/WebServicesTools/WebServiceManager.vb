' Stand-in for the PDM system's server/web services: the client's entry point, which logs on and hands out the services.
Imports Autodesk.Connectivity.WebServices

Namespace Autodesk.Connectivity.WebServicesTools

	''' <summary>
	''' Logs on with the credentials and offers one property per web service. All services act on the
	''' store of the credentials' data server and vault (see <see cref="VaultStore"/>), for the session's user.
	''' </summary>
	Public Class WebServiceManager
		Implements IDisposable

		Public Sub New(credentials As IWebServiceCredentials)
			WebServiceCredentials = credentials
			Store = VaultStore.Open(credentials.ServerIdentities.DataServer, credentials.VaultName)
			If TypeOf credentials Is SessionCredentials Then
				credentials.Session = Store.ResumeSession(DirectCast(credentials, SessionCredentials).Ticket)
			Else
				Dim userCredentials = DirectCast(credentials, UserPasswordCredentials)
				credentials.Session = Store.SignIn(userCredentials.UserName, userCredentials.Password, userCredentials.WindowsUser)
			End If
			DocumentService = New DocumentService(Me)
			DocumentServiceExtensions = New DocumentServiceExtensions(Me)
			ItemService = New ItemService(Me)
			PropertyService = New PropertyService(Me)
			JobService = New JobService(Me)
			KnowledgeVaultService = New KnowledgeVaultService(Me)
			LifeCycleService = New LifeCycleService(Me)
			CategoryService = New CategoryService(Me)
			ChangeOrderService = New ChangeOrderService(Me)
			CustomEntityService = New CustomEntityService(Me)
			SecurityService = New SecurityService(Me)
			FilestoreService = New FilestoreService(Me)
			NumberingService = New NumberingService(Me)
			AuthService = New AuthService(Me)
			AdminService = New AdminService(Me)
			RevisionService = New RevisionService(Me)
			InformationService = New InformationService(Me)
		End Sub

		Friend ReadOnly Property Store As VaultStore

		Public ReadOnly Property WebServiceCredentials As IWebServiceCredentials
		Public ReadOnly Property DocumentService As DocumentService
		Public ReadOnly Property DocumentServiceExtensions As DocumentServiceExtensions
		Public ReadOnly Property ItemService As ItemService
		Public ReadOnly Property PropertyService As PropertyService
		Public ReadOnly Property JobService As JobService
		Public ReadOnly Property KnowledgeVaultService As KnowledgeVaultService
		Public ReadOnly Property LifeCycleService As LifeCycleService
		Public ReadOnly Property CategoryService As CategoryService
		Public ReadOnly Property ChangeOrderService As ChangeOrderService
		Public ReadOnly Property CustomEntityService As CustomEntityService
		Public ReadOnly Property SecurityService As SecurityService
		Public ReadOnly Property FilestoreService As FilestoreService
		Public ReadOnly Property NumberingService As NumberingService
		Public ReadOnly Property AuthService As AuthService
		Public ReadOnly Property AdminService As AdminService
		Public ReadOnly Property RevisionService As RevisionService
		Public ReadOnly Property InformationService As InformationService

		''' <summary>Ends a session this manager opened with a user name and password.</summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If TypeOf WebServiceCredentials Is UserPasswordCredentials AndAlso WebServiceCredentials.Session IsNot Nothing Then
				Store.Write(Sub(s) s.Sessions.RemoveAll(Function(x) x.Ticket = WebServiceCredentials.Session.Id))
			End If
		End Sub

	End Class

	''' <summary>The names of the servers to work with; each data server name has its own store.</summary>
	Public Class ServerIdentities
		Public Property DataServer As String
		Public Property FileServer As String
	End Class

	Public Interface IWebServiceCredentials
		ReadOnly Property ServerIdentities As ServerIdentities
		ReadOnly Property VaultName As String
		''' <summary>The session, set when a manager has logged on.</summary>
		Property Session As Session
	End Interface

	''' <summary>Logs on as a user of the store, by name and password.</summary>
	Public Class UserPasswordCredentials
		Implements IWebServiceCredentials

		''' <param name="windowsUser">True to log on as the user the program runs as (Environment.UserName), without a password.</param>
		Public Sub New(serverIdentities As ServerIdentities, vaultName As String, userName As String, password As String, windowsUser As Boolean)
			Me.ServerIdentities = serverIdentities
			Me.VaultName = vaultName
			Me.UserName = If(windowsUser, Environment.UserName, userName)
			Me.Password = password
			Me.WindowsUser = windowsUser
		End Sub

		Public Sub New(serverIdentities As ServerIdentities, vaultName As String, userName As String, password As String)
			Me.New(serverIdentities, vaultName, userName, password, False)
		End Sub

		Public ReadOnly Property ServerIdentities As ServerIdentities Implements IWebServiceCredentials.ServerIdentities
		Public ReadOnly Property VaultName As String Implements IWebServiceCredentials.VaultName
		Public ReadOnly Property UserName As String
		Public ReadOnly Property Password As String
		Public ReadOnly Property WindowsUser As Boolean
		Public Property Session As Session Implements IWebServiceCredentials.Session
	End Class

	''' <summary>Reuses a session opened before, named by its ticket.</summary>
	Public Class SessionCredentials
		Implements IWebServiceCredentials

		Public Sub New(serverIdentities As ServerIdentities, vaultName As String, ticket As String)
			Me.ServerIdentities = serverIdentities
			Me.VaultName = vaultName
			Me.Ticket = ticket
		End Sub

		Public ReadOnly Property ServerIdentities As ServerIdentities Implements IWebServiceCredentials.ServerIdentities
		Public ReadOnly Property VaultName As String Implements IWebServiceCredentials.VaultName
		Public ReadOnly Property Ticket As String
		Public Property Session As Session Implements IWebServiceCredentials.Session
	End Class

End Namespace
