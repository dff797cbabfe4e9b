' Stand-in for the PDM system's client SDK: the vault library and its connection manager (log-on, log-off).
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

Namespace Autodesk.DataManagement.Client.Framework.Vault

	Public NotInheritable Class Library

		Private Sub New()
		End Sub

		''' <summary>Logs users on and off and tells who listens.</summary>
		Public Shared ReadOnly Property ConnectionManager As New Services.ConnectionManager

	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Services

	''' <summary>The outcome of a log-on: the connection, or why there is none.</summary>
	Public Class LogInResult

		Friend Sub New(connection As Connection, errorMessage As String)
			Me.Connection = connection
			Me.ErrorMessage = errorMessage
		End Sub

		Public ReadOnly Property Success As Boolean
			Get
				Return Connection IsNot Nothing
			End Get
		End Property

		Public ReadOnly Property Connection As Connection
		Public ReadOnly Property ErrorMessage As String
	End Class

	''' <summary>
	''' Logs on to a vault of a server (each server and vault name is a store of the server stand-in) and raises
	''' ConnectionEstablished; LogOut ends the session and raises ConnectionReleased.
	''' </summary>
	Public Class ConnectionManager

		Public Event ConnectionEstablished As EventHandler(Of ConnectionEventArgs)
		Public Event ConnectionReleased As EventHandler(Of ConnectionEventArgs)

		Friend Sub New()
		End Sub

		''' <summary>The connection of the last log-on that is still connected; Nothing when there is none.</summary>
		Public ReadOnly Property Current As Connection

		''' <summary>Logs on with a user name and password (with WindowsAuthentication: as the user the program runs as).</summary>
		Public Function LogIn(serverName As String, vaultName As String, userName As String, password As String,
							  Optional authenticationFlags As AuthenticationFlags = AuthenticationFlags.Standard) As LogInResult
			Dim connection As Connection
			Try
				Dim credentials = New UserPasswordCredentials(New ServerIdentities With {.DataServer = serverName, .FileServer = serverName}, vaultName, userName, password,
					authenticationFlags.HasFlag(AuthenticationFlags.WindowsAuthentication))
				Dim manager = New WebServiceManager(credentials)
				connection = New Connection(manager, vaultName, credentials.Session.User.Id, serverName, authenticationFlags)
			Catch ex As Exception
				Return New LogInResult(Nothing, ex.Message)
			End Try
			_Current = connection
			RaiseEvent ConnectionEstablished(Me, New ConnectionEventArgs(connection))
			Return New LogInResult(connection, Nothing)
		End Function

		''' <summary>Ends the session of a connection; it is no longer connected.</summary>
		Public Sub LogOut(connection As Connection)
			If Not connection.IsConnected Then Return
			connection.WebServiceManager.Dispose()
			connection.IsConnected = False
			If connection Is _Current Then _Current = Nothing
			RaiseEvent ConnectionReleased(Me, New ConnectionEventArgs(connection))
		End Sub

	End Class

End Namespace
