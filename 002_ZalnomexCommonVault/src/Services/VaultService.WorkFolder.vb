' Maps files in the local work folder to their Vault counterparts and edits a Vault file's
' attachments. The two listing functions share one pipeline. They scan the local folder, turn each
' path into a Vault path, and ask the DocumentService for the latest files at those paths. They
' then load the distinct parent folders and pair each local file with its Vault folder and file to
' decide whether it belongs in the result. The path helpers swap placeholders for the current
' connection's server, vault and user names. UpdateFileAttachments checks the parent out, rewrites
' its association list and checks it back in, undoing the checkout if a later step fails.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports System.Web.Services.Protocols
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.Connectivity.WebServicesTools.FilestoreService
Imports System.Windows.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports System.Web.Services.Description
Imports Autodesk.DataManagement.Client.Framework.Vault

Imports Zalnomex.Common
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports System.Diagnostics
Imports Autodesk.DataManagement.Client.Framework
Imports System.Runtime.InteropServices
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports System.Linq.Expressions


Namespace Services
Partial Public Class VaultService

    Public Function GetFilesNotInVault(folderPath As String, extensions As IEnumerable(Of String), includeOrExcludeExtensions As IncludeOrExclude, Optional vaultFolderPath As String = "$") As IEnumerable(Of WorkfolderEntity)

        ' The list is materialized once because it is enumerated several times below: for paths,
        ' for icons and for pairing.
        Dim workFolderFiles = GetFilesInFolder(folderPath, extensions, includeOrExcludeExtensions).ToList
        Dim filePaths = workFolderFiles.Select(Function(file) file.ToVaultFullName).ToArray
        ' An empty folder, or one with no matching extensions, returns early without any server
        ' call.
        If Not filePaths.Any Then Return Enumerable.Empty(Of WorkfolderEntity)

        ' Icons are keyed by upper-cased extension, so each file's extension must have an entry
        ' for the final lookup to succeed.
        Dim icons = ImageService.GetIconForExtensions(workFolderFiles, Zalnomex.Common.Enums.ShellIconSize.SmallIcon)

        Dim vaultFiles = Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(filePaths)
        Dim vaultFolders As IEnumerable(Of Autodesk.Connectivity.WebServices.Folder) =
            Enumerable.Empty(Of Autodesk.Connectivity.WebServices.Folder)

        ' Results with FolderId -1 are excluded, so only real folder ids are sent, and the folder
        ' request is skipped when none remain.
        Dim vFolders = vaultFiles.Where(Function(x) x.FolderId <> -1).Select(Function(x) x.FolderId).Distinct.ToArray

        If vFolders.Any Then vaultFolders = Connection.WebServiceManager.DocumentService.GetFoldersByIds(vFolders)

        ' Each Select wraps the previous anonymous object in a property named a, so a.a.a.a.file
        ' reaches back to the original file. A file is kept when its Vault folder was not found,
        ' when that folder holds no Vault file with the same name (validation1), or when the
        ' folder's Name is Nothing (validation2).
        Dim pairedFiles = workFolderFiles.Select(Function(file) New With {file, .workFolderName = file.FullName}) _
            .Select(Function(a) New With {a, .vaultName = a.file.ToVaultFullName}) _
            .Select(Function(a) New With {a, .vaultFolderName = System.IO.Path.GetDirectoryName(a.vaultName).Replace("\", "/")}) _
            .Select(Function(a) New With {a, .Folder = vaultFolders.FirstOrDefault(Function(folder) folder.FullName = a.vaultFolderName)}) _
            .Select(Function(a) New With {a, .validation1 = a.Folder Is Nothing OrElse vaultFiles.Where(Function(vf) vf.Name = a.a.a.a.file.Name AndAlso vf.FolderId = a.Folder.Id).Count = 0}) _
            .Select(Function(a) New With {a, .validation2 = a.a.Folder Is Nothing OrElse a.a.Folder.Name Is Nothing}) _
            .Where(Function(a) a.a.validation1 OrElse a.validation2) _
            .Select(Function(a)
                        Dim file = a.a.a.a.a.a.file
                        ' The entity has no Vault file, only the local file and its icon.
                        Return New WorkfolderEntity(Nothing, file, Nothing, icons(file.Extension.ToUpperInvariant()))
                    End Function)
        ' The query is deferred, so the pairing and filtering run each time the result is
        ' enumerated, against the Vault data already fetched above.
        Return pairedFiles
    End Function

    Public Function GetFilesInVault(folderPath As String, extensions As IEnumerable(Of String), includeOrExcludeExtensions As IncludeOrExclude, Optional vaultFolderPath As String = "$") As IEnumerable(Of WorkfolderEntity)

        Dim workFolderFiles = GetFilesInFolder(folderPath, extensions, includeOrExcludeExtensions).ToList
        Dim filePaths = workFolderFiles.Select(Function(file) file.ToVaultFullName).ToArray
        If Not filePaths.Any Then Return Enumerable.Empty(Of WorkfolderEntity)

        Dim vaultFiles = Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(filePaths)

        ' Id -1 marks a path with no Vault file, so those entries are dropped before conversion
        ' and state lookup.
        Dim foundFiles = vaultFiles.Where(Function(x) x.Id <> -1)
        Dim vaultFileIterations = foundFiles.ToFileIterations
        Dim states = GetEntityStateInfo(vaultFileIterations, Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Shell_Icon_Size_16x16)
        Dim icons = ImageService.GetIconForExtensions(workFolderFiles, Zalnomex.Common.Enums.ShellIconSize.SmallIcon)

        Dim vaultFolders As IEnumerable(Of Autodesk.Connectivity.WebServices.Folder) =
            Enumerable.Empty(Of Autodesk.Connectivity.WebServices.Folder)

        ' Folder ids come from found files only, unlike GetFilesNotInVault, which reads them from
        ' all results.
        Dim vFolders = foundFiles.Where(Function(x) x.FolderId <> -1).Select(Function(x) x.FolderId).Distinct.ToArray

        If vFolders.Any Then vaultFolders = Connection.WebServiceManager.DocumentService.GetFoldersByIds(vFolders)

        ' Same pairing as GetFilesNotInVault but inverted: a file survives only if its Vault
        ' folder exists with a name and an iteration with the same EntityName sits in that folder.
        Dim pairedFiles = workFolderFiles.Select(Function(file) New With {file, .workFolderName = file.FullName}) _
        .Select(Function(a) New With {a, .vaultName = a.file.ToVaultFullName}) _
        .Select(Function(a) New With {a, .vaultFolderName = System.IO.Path.GetDirectoryName(a.vaultName).Replace("\", "/")}) _
        .Select(Function(a) New With {a, .Folder = vaultFolders.FirstOrDefault(Function(folder) folder.FullName = a.vaultFolderName)}) _
        .Where(Function(a) a.Folder IsNot Nothing AndAlso a.Folder.Name IsNot Nothing) _
        .Select(Function(a) New With {a, .vaultFile = vaultFileIterations.FirstOrDefault(Function(vf) vf.EntityName = a.a.a.a.file.Name AndAlso vf.FolderId = a.Folder.Id)}) _
        .Where(Function(a) a.vaultFile IsNot Nothing) _
        .Select(Function(a)
                    ' Five levels of a lead back to the original FileInfo, one per wrapping Select
                    ' before this one.
                    Dim file = a.a.a.a.a.file
                    Return New WorkfolderEntity(a.vaultFile, file, Nothing, icons(file.Extension.ToUpperInvariant()))
                End Function)


        Return pairedFiles

    End Function

    ''' <summary>
    ''' Translates a path with environment variables to the static path of the current vault connection.
    ''' </summary>
    Public Function ToStaticPath(path As String) As String
        ' FileService resolves its own placeholders first, then the connection-specific ones are
        ' filled in.
        path = FileService.ToStaticPath(path)
        path = path.Replace("%VAULTSERVERNAME%", Me.VaultDataServerName) _
                    .Replace("%VAULTNAME%", Me.VaultName) _
                    .Replace("%VAULTUSERNAME%", Me.VaultUserName)
        Return path
    End Function

    Public Function ToVariablePath(path As String) As String
        path = FileService.ToVariablePath(path)
        ' The vault name is matched only between backslashes, so a vault name that also occurs
        ' inside another path segment is left alone. Replacements are case-sensitive.
        path = path.Replace(Me.VaultDataServerName, "%VAULTSERVERNAME%") _
            .Replace(Me.VaultUserName, "%VAULTUSERNAME%") _
            .Replace("\" & Me.VaultName & "\", "\%VAULTNAME%\")

        Return path
    End Function

    ''' <summary>
    ''' Creates a workfolder if it does not exist and opens it in separate window.
    ''' </summary>
    ''' <param name="ent">FileIteration Or Folder</param>
    Public Sub GoToWorkFolder(ent As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

        Try
            Dim dirName As String
            ' Only FILE and FLDR entity classes have a work-folder location. A file maps to the
            ' directory containing its local copy, and a folder maps to its own working folder.
            Select Case ent.EntityClass.ServerId
                Case "FILE"

                    dirName = System.IO.Path.GetDirectoryName(Connection.WorkingFoldersManager.GetPathOfFileInWorkingFolder(DirectCast(ent, Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)).FullPath)

                Case "FLDR"

                    dirName = Connection.WorkingFoldersManager.GetWorkingFolder(DirectCast(ent, Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder).FullName).FullPath

                Case Else
                    ' This exception is caught below and rewrapped with the Failed GoToWorkfolder
                    ' prefix like any other error.
                    Throw New Exception("No work folder for entity type: " & ent.EntityClass.ServerId)
            End Select

            ' The directory may not exist locally yet, so it is created before the shell is asked
            ' to open it.
            FileService.CreateDir(dirName, False)
            ' Starting a process on a directory path lets the shell open it in a file browser
            ' window.
            System.Diagnostics.Process.Start(dirName)
        Catch ex As Exception
            ' Only the message text is carried into the new exception, not the original exception
            ' object.
            Throw New Exception("Failed GoToWorkfolder: " & ex.Message.ToErrorDescription)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the VaultFile by the workfolderfilename. Renaming the file in workfolder therefore not possible.
    ''' </summary>
    ''' <param name="docFullName">Project File into work folder</param>
    ''' <returns>Vault File</returns>
    Public Function GetVaultFileByWorkFolderName(docFullName As String) As Autodesk.Connectivity.WebServices.File

        ' The local path is converted to its Vault path, so a renamed local file no longer matches
        ' its Vault file.
        Dim filePath() As String = {docFullName.ToVaultFullName}
        Dim foundFiles As Autodesk.Connectivity.WebServices.File() = Me.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(filePath)
        ' FirstOrDefault returns Nothing only if the server returns an empty array. Other code in
        ' this class treats an Id of -1 as no match, so callers may need to check it.
        Dim foundFile As Autodesk.Connectivity.WebServices.File = foundFiles.FirstOrDefault
        Return foundFile
    End Function

    ''' <summary>
    ''' Gets the Vault Folder for the corresponding WorkFolder Name.
    ''' </summary>
    ''' <param name="folderFullname">fullname of workfolder</param>
    Public Function GetVaultFolderByWorkFolderName(folderFullname As String) As Autodesk.Connectivity.WebServices.Folder

        Dim vaultRootFolder = Me.Connection.WebServiceManager.DocumentService.GetFolderRoot
        ' The trailing slash lets the work-folder prefix, including its separator, be replaced in
        ' one step. For example, with work folder C:\Work\ and root $, C:\Work\Parts\A becomes
        ' $/PARTS/A.
        Dim vaultRootFolderPath As String = vaultRootFolder.FullName & "/"
        ' Both sides are upper-cased so the prefix match ignores case. The resulting Vault path is
        ' entirely upper case.
        Dim vaultfolderName = folderFullname.ToUpper.Replace(Me.WorkFolder.ToUpper, vaultRootFolderPath.ToUpper).Replace("\", "/")

        Dim folderPath() As String = {vaultfolderName}

        Dim foundFolders As Autodesk.Connectivity.WebServices.Folder() =
            Me.Connection.WebServiceManager.DocumentService.FindFoldersByPaths(folderPath)
        Dim foundFolder As Autodesk.Connectivity.WebServices.Folder = foundFolders.FirstOrDefault
        Return foundFolder
    End Function

    ''' <summary>
    '''  This function accepts a list of entities and a parent item.
    '''  The file associations are updated to attach or detach the entities
    '''  to or from the parent item.  Finally a new iteration of the parent item is created, saved
    '''  and returned.
    '''  If the parent item is checked out or locked an error will be raised.
    ''' </summary>
    ''' <param name="parentFile">parent file to check</param>
    ''' <param name="attachments">Entity attachments</param>
    ''' <param name="attachDetach">attach or detach these attachments</param>
    ''' <returns>Checked in parent entity</returns>
    Public Function UpdateFileAttachments(parentFile As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration, attachments As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity), attachDetach As AttachDetach) As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration

        ' An existing checkout or lock is rejected up front, because this method performs its own
        ' checkout and check-in.
        If parentFile.IsCheckedOut OrElse parentFile.IsLocked Then
            Throw New Exception("File checked out or locked, unable to modify attachments")
        End If

        ' The entities are materialized once because the Detach predicate scans them for every
        ' association.
        Dim attachmentList As List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity) = attachments.ToList
        ' The checkout sits outside the Try, so a failed checkout is not followed by
        ' UndoCheckoutFile.
        CheckoutFile(parentFile)
        Try
        ' The parent's current associations are the base list. Detach removes entries from it and
        ' Attach appends to it, and the whole list is then sent back on check-in.
        Dim fileAssocArray As List(Of Autodesk.Connectivity.WebServices.FileAssocParam) = GetLatestFileAssociations(parentFile, False).ToList

        Select Case attachDetach
            Case Zalnomex.Common.Vault.Enums.AttachDetach.Detach
                ' Remove the Dependency
                fileAssocArray.RemoveAll(Function(x) attachmentList.FindIndex(Function(a) a.EntityIterationId = x.CldFileId) <> -1)
            Case Zalnomex.Common.Vault.Enums.AttachDetach.Attach
                ' Add the Dependency
                attachmentList.ForEach(
                    Sub(x)
                        ' An attachment already present as a child id is skipped, so attaching
                        ' twice creates no duplicate association.
                        If fileAssocArray.FindIndex(Function(f) f.CldFileId = x.EntityIterationId) = -1 Then
                            ' New links use the attachment's iteration id as both child and
                            ' reference id and are typed as Dependency.
                            Dim depAdd As New Autodesk.Connectivity.WebServices.FileAssocParam With {
                                .CldFileId = x.EntityIterationId,
                                .RefId = x.EntityIterationId,
                                .Typ = AssociationType.Dependency
                                }
                            fileAssocArray.Add(depAdd)
                        End If
                    End Sub)
        End Select

        ' The check-in releases the checkout and keeps the parent's classification and hidden
        ' flag. It returns the new iteration, which is converted to a FileIteration.
        Dim updFile = Connection.WebServiceManager.DocumentService.CheckinUploadedFile(parentFile.EntityMasterId, "Modified attachments", False, DateTime.Now,
                                                                              fileAssocArray.ToArray, Nothing, True, Nothing, parentFile.FileClassification, parentFile.IsHidden, Nothing)
        Return updFile.ToFileIteration
        Catch
            Dim downloadTicket As Autodesk.Connectivity.WebServices.ByteArray = Nothing
            ' Any failure after checkout releases the checkout again so the parent is not left
            ' checked out.
            Connection.WebServiceManager.DocumentService.UndoCheckoutFile(parentFile.EntityMasterId, downloadTicket)
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function

End Class
End Namespace
