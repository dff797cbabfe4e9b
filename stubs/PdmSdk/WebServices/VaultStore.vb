' Stand-in for the PDM system's server/web services: the server's store, kept as JSON beside the content files.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Namespace Autodesk.Connectivity.WebServices

	''' <summary>
	''' The store of one vault of one server. Its folder is PDM_STORE\&lt;server&gt;\&lt;vault&gt; (PDM_STORE is an
	''' environment variable naming a root folder; without it, a folder "PdmStore" in the temp folder is used).
	''' The state is kept in store.json, file contents in the sub-folder "content". A new store is seeded with
	''' what the callers need (see <see cref="StoreData.Seed"/>). The services reach it through their manager;
	''' each call reads the state (reloaded when another program changed the file) and writes it back after a change.
	''' </summary>
	Public Class VaultStore

		Public Const StoreFolderVariable As String = "PDM_STORE"

		Private Shared ReadOnly _stores As New Dictionary(Of String, VaultStore)(StringComparer.OrdinalIgnoreCase)

		Friend Shared ReadOnly JsonSettings As New JsonSerializerSettings With {
			.TypeNameHandling = TypeNameHandling.Auto,
			.ObjectCreationHandling = ObjectCreationHandling.Replace,
			.Formatting = Formatting.Indented
		}

		Private _data As StoreData
		Private _stamp As DateTime

		Private Sub New(folder As String)
			Me.Folder = folder
		End Sub

		''' <summary>The folder of this store.</summary>
		Public ReadOnly Property Folder As String

		''' <summary>The root of all stores: the folder the environment variable PDM_STORE names.</summary>
		Public Shared ReadOnly Property RootFolder As String
			Get
				Dim root = Environment.GetEnvironmentVariable(StoreFolderVariable)
				If String.IsNullOrWhiteSpace(root) Then root = Path.Combine(Path.GetTempPath(), "PdmStore")
				Return Path.GetFullPath(root)
			End Get
		End Property

		''' <summary>The folder of the store of a server name and vault name.</summary>
		Public Shared Function FolderOf(serverName As String, vaultName As String) As String
			Return Path.Combine(RootFolder, ToFolderName(serverName), ToFolderName(vaultName))
		End Function

		Private Shared Function ToFolderName(name As String) As String
			If String.IsNullOrWhiteSpace(name) Then Throw New WebServiceException("No server or vault name given")
			Dim invalid = Path.GetInvalidFileNameChars()
			Return New String(name.Trim().Select(Function(c) If(invalid.Contains(c) OrElse c = ":"c, "_"c, c)).ToArray())
		End Function

		Friend Shared Function Open(serverName As String, vaultName As String) As VaultStore
			Dim folder = FolderOf(serverName, vaultName)
			SyncLock _stores
				Dim store As VaultStore = Nothing
				If Not _stores.TryGetValue(folder, store) Then
					store = New VaultStore(folder)
					_stores.Add(folder, store)
				End If
				Return store
			End SyncLock
		End Function

		Private ReadOnly Property StateFile As String
			Get
				Return Path.Combine(Folder, "store.json")
			End Get
		End Property

		Friend ReadOnly Property ContentFolder As String
			Get
				Return Path.Combine(Folder, "content")
			End Get
		End Property

		''' <summary>Loads the state when it is new to this program or changed on disk; a missing store is seeded.</summary>
		Private Sub Refresh()
			If System.IO.File.Exists(StateFile) Then
				Dim stamp = System.IO.File.GetLastWriteTimeUtc(StateFile)
				If _data Is Nothing OrElse stamp <> _stamp Then
					_data = JsonConvert.DeserializeObject(Of StoreData)(System.IO.File.ReadAllText(StateFile), JsonSettings)
					_stamp = stamp
				End If
			Else
				_data = New StoreData()
				_data.Seed()
				Save()
			End If
		End Sub

		Private Sub Save()
			Directory.CreateDirectory(Folder)
			Dim temp = StateFile & ".tmp"
			System.IO.File.WriteAllText(temp, JsonConvert.SerializeObject(_data, JsonSettings))
			If System.IO.File.Exists(StateFile) Then System.IO.File.Delete(StateFile)
			System.IO.File.Move(temp, StateFile)
			_stamp = System.IO.File.GetLastWriteTimeUtc(StateFile)
		End Sub

		''' <summary>Runs a query on the state and returns a copy of its result.</summary>
		Friend Function Read(Of T)(query As Func(Of StoreData, T)) As T
			SyncLock Me
				Refresh()
				Return Copy(query(_data))
			End SyncLock
		End Function

		''' <summary>Runs a change on the state, saves it and returns a copy of its result. A failing change saves nothing.</summary>
		Friend Function Write(Of T)(change As Func(Of StoreData, T)) As T
			SyncLock Me
				Refresh()
				Dim before = JsonConvert.SerializeObject(_data, JsonSettings)
				Try
					Dim result = change(_data)
					Save()
					Return Copy(result)
				Catch
					_data = JsonConvert.DeserializeObject(Of StoreData)(before, JsonSettings)
					Throw
				End Try
			End SyncLock
		End Function

		Friend Sub Write(change As Action(Of StoreData))
			Write(Function(d)
					  change(d)
					  Return True
				  End Function)
		End Sub

		Friend Shared Function Copy(Of T)(value As T) As T
			If value Is Nothing Then Return value
			Return JsonConvert.DeserializeObject(Of T)(JsonConvert.SerializeObject(value, JsonSettings), JsonSettings)
		End Function

#Region "Sessions"

		Friend Function SignIn(userName As String, password As String, windowsUser As Boolean) As Session
			Return Write(Function(d)
							 Dim user = d.Users.FirstOrDefault(Function(u) String.Equals(u.User.Name, userName, StringComparison.OrdinalIgnoreCase))
							 If user Is Nothing OrElse Not user.User.IsActive OrElse (Not windowsUser AndAlso If(user.Password, "") <> If(password, "")) Then
								 Throw New WebServiceException($"Log on failed for user '{userName}'")
							 End If
							 Dim ticket = Guid.NewGuid().ToString("N")
							 d.Sessions.Add(New SessionRecord With {.Ticket = ticket, .UserId = user.User.Id})
							 If d.Sessions.Count > 100 Then d.Sessions.RemoveAt(0)
							 Return New Session With {.Id = ticket, .User = user.User}
						 End Function)
		End Function

		Friend Function ResumeSession(ticket As String) As Session
			Return Read(Function(d)
							Dim session = d.Sessions.FirstOrDefault(Function(s) s.Ticket = ticket)
							If session Is Nothing Then Throw New WebServiceException("The session has ended or never began")
							Return New Session With {.Id = ticket, .User = d.UserById(session.UserId)}
						End Function)
		End Function

#End Region

#Region "Content"

		''' <summary>Keeps bytes as a new content file and returns its ticket.</summary>
		Friend Function AddContent(bytes As Byte(), props As Dictionary(Of String, Object)) As ByteArray
			Dim id = Write(Function(d)
							   Dim record = New ContentRecord With {.Id = d.NewId(), .Size = bytes.LongLength, .Checksum = Checksum(bytes), .Props = If(props, New Dictionary(Of String, Object))}
							   Directory.CreateDirectory(ContentFolder)
							   System.IO.File.WriteAllBytes(ContentPath(record.Id), bytes)
							   d.Contents.Add(record)
							   Return record.Id
						   End Function)
			Return Ticket(id)
		End Function

		Friend Function ContentPath(contentId As Long) As String
			Return Path.Combine(ContentFolder, contentId & ".bin")
		End Function

		Friend Shared Function Ticket(contentId As Long) As ByteArray
			Return New ByteArray With {.Bytes = Encoding.UTF8.GetBytes("content:" & contentId)}
		End Function

		''' <summary>The content id a ticket names.</summary>
		Friend Shared Function ContentIdOf(ticket As Byte()) As Long
			Dim text = If(ticket Is Nothing, "", Encoding.UTF8.GetString(ticket))
			Dim id As Long
			If Not text.StartsWith("content:") OrElse Not Long.TryParse(text.Substring(8), id) Then Throw New WebServiceException("Not a ticket of this server")
			Return id
		End Function

		Friend Shared Function Checksum(bytes As Byte()) As Integer
			Dim sum As Integer = 0
			For Each b In bytes
				sum = CInt((CLng(sum) * 31 + b) And &H7FFFFFFFL)
			Next
			Return sum
		End Function

#End Region

	End Class

End Namespace
