' Stand-in for the PDM system's client SDK: the working folders (the local folder of each vault folder).
Imports System.IO
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

	''' <summary>
	''' The local folder of each vault folder: the folder set for it or for its nearest parent, followed by the
	''' rest of its vault path. The root "$" is in the folder the environment variable PDM_WORKING_FOLDER names
	''' (without it, the folder PdmWorkingFolder\&lt;vault&gt; in the temp folder) until another is set. Settings
	''' hold for all connections to the same vault in this program.
	''' </summary>
	Public Class WorkingFoldersManager

		Public Const WorkingFolderVariable As String = "PDM_WORKING_FOLDER"

		Private Shared ReadOnly _settings As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>The folders set for this vault, by vault path.</summary>
		Private ReadOnly Property Settings As Dictionary(Of String, String)
			Get
				SyncLock _settings
					Dim key = _connection.Server & "|" & _connection.Vault
					Dim result As Dictionary(Of String, String) = Nothing
					If Not _settings.TryGetValue(key, result) Then
						result = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
						Dim root = Environment.GetEnvironmentVariable(WorkingFolderVariable)
						If String.IsNullOrWhiteSpace(root) Then root = Path.Combine(Path.GetTempPath(), "PdmWorkingFolder", _connection.Vault)
						result("$") = Path.GetFullPath(root)
						_settings.Add(key, result)
					End If
					Return result
				End SyncLock
			End Get
		End Property

		Private Shared Function Normalized(vaultPath As String) As String
			Dim result = If(vaultPath, "").Replace("\"c, "/"c).TrimEnd("/"c)
			Return If(result = "", "$", result)
		End Function

		Public Sub SetWorkingFolder(vaultFolderPath As String, localFolder As FolderPathAbsolute)
			SyncLock _settings
				Settings(Normalized(vaultFolderPath)) = localFolder.FullPath
			End SyncLock
		End Sub

		''' <summary>The local folder of a vault folder path such as $/Designs/Project.</summary>
		Public Function GetWorkingFolder(vaultFolderPath As String) As FolderPathAbsolute
			Dim path = Normalized(vaultFolderPath)
			Dim rest As New List(Of String)
			SyncLock _settings
				Do
					Dim local As String = Nothing
					If Settings.TryGetValue(path, local) Then
						rest.Reverse()
						Return New FolderPathAbsolute(IO.Path.Combine({local}.Concat(rest).ToArray()))
					End If
					Dim slash = path.LastIndexOf("/"c)
					If slash < 0 Then Throw New ArgumentException($"{vaultFolderPath} is not a vault path", NameOf(vaultFolderPath))
					rest.Add(path.Substring(slash + 1))
					path = path.Substring(0, slash)
				Loop
			End SyncLock
		End Function

		Public Function GetPathOfFileInWorkingFolder(file As FileIteration) As FilePathAbsolute
			Dim folder = _connection.WebServiceManager.DocumentService.GetFolderById(file.FolderId)
			Return New FilePathAbsolute(Path.Combine(GetWorkingFolder(folder.FullName).FullPath, file.EntityName))
		End Function

	End Class

End Namespace
