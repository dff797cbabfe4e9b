Imports System.Collections.Specialized
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms

Namespace Services
    ''' <summary>
    ''' File and folder helpers. Deleting clears the read-only flag first, since files fetched
    ''' from the vault are read-only.
    ''' </summary>
    Public Class FileService

        ''' <summary>
        ''' Raised by PurgeWorkfolder with a status text for each file it deletes.
        ''' </summary>
        Public Shared Event OnPurgeWorkFolder(status As String)

#Region "Folders"
        ''' <summary>
        ''' Creates the folder with any missing parents and returns its path. An existing folder is
        ''' kept as it is.
        ''' </summary>
        Public Shared Function CreateDir(path As String, Optional setAllUsersFullAccess As Boolean = False) As String
            Directory.CreateDirectory(IO.Path.GetFullPath(path))
            If setAllUsersFullAccess Then
                Dim security = Directory.GetAccessControl(path)
                security.AddAccessRule(AllUsersFullAccessRule(InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit))
                Directory.SetAccessControl(path, security)
            End If
            Return path
        End Function

        ''' <summary>
        ''' Creates a new, empty folder in the temp folder and returns its path.
        ''' </summary>
        Public Shared Function GetNewTempFolderFullName() As String
            Return CreateDir(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        End Function

        Public Shared Function CreateTempDir(Optional setAllUsersFullAccess As Boolean = False) As String
            Return CreateDir(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), setAllUsersFullAccess)
        End Function

        ''' <summary>
        ''' Deletes the folder with everything in it; a missing folder is no error.
        ''' </summary>
        Public Shared Sub DeleteDir(path As String)
            If Not Directory.Exists(path) Then Return
            For Each fileName In Directory.GetFiles(path, "*", SearchOption.AllDirectories)
                File.SetAttributes(fileName, FileAttributes.Normal)
            Next
            Directory.Delete(path, True)
        End Sub

        ''' <summary>
        ''' Removes the local copies below a work folder: read-only files (unchanged copies of vault
        ''' files) always, writable files (checked out or new) only if asked, then the folders left
        ''' empty. OnPurgeWorkFolder reports each deleted file.
        ''' </summary>
        Public Shared Sub PurgeWorkfolder(folderPath As String, deleteWritableFiles As Boolean)
            If Not Directory.Exists(folderPath) Then Return
            For Each fileName In Directory.GetFiles(folderPath, "*", SearchOption.AllDirectories)
                If deleteWritableFiles OrElse File.GetAttributes(fileName).HasFlag(FileAttributes.ReadOnly) Then
                    RaiseEvent OnPurgeWorkFolder($"Deleting {fileName}")
                    DeleteFile(fileName)
                End If
            Next
            ' Deepest folders first, so a parent is empty once its children are gone.
            For Each folder In Directory.GetDirectories(folderPath, "*", SearchOption.AllDirectories).OrderByDescending(Function(x) x.Length)
                If Not Directory.EnumerateFileSystemEntries(folder).Any() Then Directory.Delete(folder)
            Next
            If Not Directory.EnumerateFileSystemEntries(folderPath).Any() Then Directory.Delete(folderPath)
        End Sub

        ''' <summary>
        ''' Asks the user for a folder; String.Empty when the dialog is cancelled.
        ''' </summary>
        Public Shared Function BrowseFolder(description As String) As String
            Using dialog As New FolderBrowserDialog With {.Description = description}
                If dialog.ShowDialog() = DialogResult.OK Then Return dialog.SelectedPath
            End Using
            Return String.Empty
        End Function
#End Region

#Region "Files"
        ''' <summary>
        ''' Deletes the file, read-only or not; a missing file is no error.
        ''' </summary>
        Public Shared Sub DeleteFile(fileName As String)
            If Not File.Exists(fileName) Then Return
            File.SetAttributes(fileName, FileAttributes.Normal)
            File.Delete(fileName)
        End Sub

        ''' <summary>
        ''' Moves the file, replacing a file of the target name and creating the target folder. A file
        ''' moved onto its own name stays.
        ''' </summary>
        Public Shared Sub MoveFile(sourceFileName As String, targetFileName As String, setAllUsersFullAccess As Boolean)
            CreateDir(Path.GetDirectoryName(targetFileName))
            If Not String.Equals(Path.GetFullPath(sourceFileName), Path.GetFullPath(targetFileName), StringComparison.OrdinalIgnoreCase) Then
                DeleteFile(targetFileName)
                File.Move(sourceFileName, targetFileName)
            End If
            If setAllUsersFullAccess Then GrantAllUsersFullAccess(targetFileName)
        End Sub

        ''' <summary>
        ''' Copies the file, replacing a file of the target name and creating the target folder.
        ''' </summary>
        Public Shared Sub CopyFile(sourceFileName As String, targetFileName As String, setAllUsersFullAccess As Boolean)
            CreateDir(Path.GetDirectoryName(targetFileName))
            DeleteFile(targetFileName)
            File.Copy(sourceFileName, targetFileName)
            If setAllUsersFullAccess Then GrantAllUsersFullAccess(targetFileName)
        End Sub

        Public Shared Sub SetFileAttributes(fileName As String, attributes As FileAttributes)
            File.SetAttributes(fileName, attributes)
        End Sub

        ''' <summary>
        ''' Where the thumbnail image of a model's report is kept: the temp folder, named after the
        ''' model, for example "Bracket_thumbnail.png" for "C:\Work\Bracket.ipt".
        ''' </summary>
        Public Shared Function GetReportThumbnailFullName(modelFullFileName As String) As String
            Return Path.Combine(Path.GetTempPath(), $"{Path.GetFileNameWithoutExtension(modelFullFileName)}_thumbnail.png")
        End Function

        ''' <summary>
        ''' Asks the user for a file of this extension (for example ".csv") and writes the lines to
        ''' it. Nothing is written when the dialog is cancelled.
        ''' </summary>
        Public Shared Sub SaveList(lines As IEnumerable(Of String), extension As String)
            Using dialog As New SaveFileDialog With {
                .DefaultExt = extension,
                .Filter = $"*{extension}|*{extension}"
            }
                If dialog.ShowDialog() = DialogResult.OK Then File.WriteAllLines(dialog.FileName, lines)
            End Using
        End Sub

        ''' <summary>
        ''' Puts the files on the clipboard as a file list, so they can be pasted in the file browser.
        ''' </summary>
        Public Shared Sub AddToClipboard(fileNames As IEnumerable(Of String), action As Enums.AddToClipboard)
            Dim fileList As New StringCollection()
            fileList.AddRange(fileNames.ToArray())
            Dim data As New DataObject()
            data.SetFileDropList(fileList)
            Dim effect = DragDropEffects.Copy
            data.SetData("Preferred DropEffect", New MemoryStream(BitConverter.GetBytes(CInt(effect))))
            Clipboard.SetDataObject(data, True)
        End Sub

        Private Shared Sub GrantAllUsersFullAccess(fileName As String)
            Dim security = File.GetAccessControl(fileName)
            security.AddAccessRule(AllUsersFullAccessRule(InheritanceFlags.None))
            File.SetAccessControl(fileName, security)
        End Sub

        Private Shared Function AllUsersFullAccessRule(inheritance As InheritanceFlags) As FileSystemAccessRule
            Return New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing),
                                            FileSystemRights.FullControl, inheritance, PropagationFlags.None, AccessControlType.Allow)
        End Function
#End Region

#Region "Paths"
        ''' <summary>
        ''' Replaces environment variables such as %APPDATA% with their values.
        ''' </summary>
        Public Shared Function ToStaticPath(path As String) As String
            Return Environment.ExpandEnvironmentVariables(path)
        End Function

        ''' <summary>
        ''' The reverse of ToStaticPath for the user's and the machine's common folders: the longest
        ''' matching folder is replaced by its variable, for example
        ''' "C:\Users\ann\AppData\Roaming\x" by "%APPDATA%\x".
        ''' </summary>
        Public Shared Function ToVariablePath(path As String) As String
            For Each variable In {"LOCALAPPDATA", "APPDATA", "PROGRAMDATA", "TEMP", "USERPROFILE"}.
                Select(Function(name) New With {name, .value = Environment.GetEnvironmentVariable(name)}).
                Where(Function(x) Not String.IsNullOrEmpty(x.value)).
                OrderByDescending(Function(x) x.value.Length)
                Dim index = path.IndexOf(variable.value, StringComparison.OrdinalIgnoreCase)
                If index >= 0 Then path = path.Substring(0, index) & $"%{variable.name}%" & path.Substring(index + variable.value.Length)
            Next
            Return path
        End Function
#End Region

    End Class
End Namespace
