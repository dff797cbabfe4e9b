' Stand-in for the PDM system's client SDK: a connection to one vault of one server, with its managers.
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

	''' <summary>How a connection logged on. ReadOnly connections refuse changes made through the managers.</summary>
	<Flags>
	Public Enum AuthenticationFlags
		Standard = 1
		[ReadOnly] = 2
		WindowsAuthentication = 8
	End Enum

	''' <summary>
	''' A logged-on vault: the web services of its manager and the client managers working through them.
	''' Log on with <see cref="Vault.Library.ConnectionManager"/> (LogIn) or build one around a manager that has logged on.
	''' </summary>
	Public Class Connection

		Public Sub New(webServiceManager As WebServiceManager, vaultName As String, userId As Long, serverName As String, authenticationFlags As AuthenticationFlags)
			Me.WebServiceManager = webServiceManager
			Vault = vaultName
			Me.UserID = userId
			Server = serverName
			Me.AuthenticationFlags = authenticationFlags
			FileManager = New FileManager(Me)
			FolderManager = New FolderManager(Me)
			PropertyManager = New PropertyManager(Me)
			WorkingFoldersManager = New WorkingFoldersManager(Me)
			ItemManager = New ItemManager(Me)
			ChangeOrderManager = New ChangeOrderManager(Me)
			CustomObjectManager = New CustomObjectManager(Me)
			CategoryManager = New CategoryManager(Me)
			PersistableIdManager = New PersistableIdManager(Me)
		End Sub

		Public ReadOnly Property WebServiceManager As WebServiceManager
		Public ReadOnly Property Vault As String
		Public ReadOnly Property Server As String
		Public ReadOnly Property UserID As Long
		Friend ReadOnly Property AuthenticationFlags As AuthenticationFlags

		Public ReadOnly Property UserName As String
			Get
				Return WebServiceManager.WebServiceCredentials.Session.User.Name
			End Get
		End Property

		''' <summary>The ticket of the session; another program logs on with it through SessionCredentials.</summary>
		Public ReadOnly Property Ticket As String
			Get
				Return WebServiceManager.WebServiceCredentials.Session.Id
			End Get
		End Property

		''' <summary>True until the connection manager logs the connection out.</summary>
		Public Property IsConnected As Boolean
			Get
				Return _isConnected
			End Get
			Friend Set(value As Boolean)
				_isConnected = value
			End Set
		End Property
		Private _isConnected As Boolean = True

		Public ReadOnly Property IsReadOnly As Boolean
			Get
				Return AuthenticationFlags.HasFlag(AuthenticationFlags.ReadOnly)
			End Get
		End Property

		Public ReadOnly Property FileManager As FileManager
		Public ReadOnly Property FolderManager As FolderManager
		Public ReadOnly Property PropertyManager As PropertyManager
		Public ReadOnly Property WorkingFoldersManager As WorkingFoldersManager
		Public ReadOnly Property ItemManager As ItemManager
		Public ReadOnly Property ChangeOrderManager As ChangeOrderManager
		Public ReadOnly Property CustomObjectManager As CustomObjectManager
		Public ReadOnly Property CategoryManager As CategoryManager
		Public ReadOnly Property PersistableIdManager As PersistableIdManager

		''' <summary>Refuses a change on a read-only connection.</summary>
		Friend Sub RequireWritable()
			If IsReadOnly Then Throw New InvalidOperationException($"The connection to {Vault} is read-only")
		End Sub

	End Class

	Public Class ConnectionEventArgs
		Inherits EventArgs

		Public Sub New(connection As Connection)
			Me.Connection = connection
		End Sub

		Public ReadOnly Property Connection As Connection
	End Class

End Namespace
