' Looks up parent and child files of Vault files through their file associations, downloads
' entities into a fresh temp folder, deletes entities in the vault or downloaded copies on disk,
' and creates folder paths. GetParents hands off to GetFileParents, which reads association lites,
' keeps direct or attachment links, turns parent iteration ids into latest files through
' GetUniqueParents and then expands those parents with GetFileAssociationLites.
' DownloadFilesToTempProgress resets file attributes to Normal so the DeleteFiles overload for
' FileAcquisitionResult can later remove the downloads with File.Delete. Every vault call goes
' through the shared Connection.
Imports System.IO
Imports Autodesk.Connectivity.WebServices
Imports ACW = Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Jobs.Params
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Services
Imports Autodesk.DataManagement.Client.Framework.Vault.Services.Connection
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports VDF = Autodesk.DataManagement.Client.Framework
Imports Autodesk.Connectivity.WebServicesTools
Imports Zalnomex.Common.Enums


Namespace Services
Partial Public Class VaultService

#Region "Methods"

    ''' <summary>
    ''' Get parents from list of file associations
    ''' </summary>
    ''' <returns>IEnumerable of FileIteration</returns>
    Public Function GetUniqueParents(ByVal fileAssociations As IEnumerable(Of FileAssocLite)) As IEnumerable(Of FileIteration)
        ' Get latest parents
        Dim allAttachmentParents = Connection.FileManager.GetLatestFilesByIterationIds(
            ids:=fileAssociations.Select(Function(f) f.ParFileId).ToArray()).Values.ToArray()

        ' Projects the latest-file values into a separate array that RemoveDuplicates is then
        ' called on.
        Dim uniqueFiles = allAttachmentParents.Select(Function(file) file).ToArray()

        ' Return unique entries
        uniqueFiles.RemoveDuplicates()

        Return uniqueFiles
    End Function

    ''' <summary>
    ''' Delegates with the same arguments to GetFileParents.
    ''' </summary>
    Public Function GetParents(ByVal childIds As IEnumerable(Of Long),
                                          ByVal includeAttachments As Boolean,
                                          ByVal includeHidden As Boolean,
                                          Optional versionGatheringOption As VersionGatheringOption = Nothing) As IEnumerable(Of FileIteration)
        Return GetFileParents(childIds, includeAttachments, includeHidden, versionGatheringOption)
    End Function

    ''' <summary>
    ''' Gets the parents of the given child iterations and returns them as FileIteration objects.
    ''' When no association survives the filter, it returns an empty sequence, not Nothing.
    ''' </summary>
    Public Function GetFileParents(ByVal childIds As IEnumerable(Of Long),
                                   ByVal includeAttachments As Boolean,
                                   ByVal includeHidden As Boolean,
                                   Optional versionGatheringOption As VersionGatheringOption = Nothing) As IEnumerable(Of FileIteration)

        ' Get all associations to children (includes attachments and hidden items)
        Dim fileAssociations = Connection.WebServiceManager.DocumentService.GetFileAssociationLitesByIds(
            childIds.ToArray(),
            FileAssocAlg.LatestConsumable,
            FileAssociationTypeEnum.All,
            True,
            FileAssociationTypeEnum.All,
            True,
            True,
            True,
            True).ToArray().Where(Function(fa) fa.RefId = Nothing OrElse fa.Typ = FileAssociationTypeEnum.Attachment)

        ' Materializes the deferred Where once, so that Any and GetUniqueParents do not each run
        ' the filter again.
        Dim fileAssociationLites As FileAssocLite() = fileAssociations.Select(Function(fa) fa).ToArray()

        ' Check 
        If fileAssociationLites.Any() Then

            ' Get unique parents
            Dim uniqueParents = GetUniqueParents(fileAssociationLites)

            ' Get all parents (incl attachments and hidden) of the lowest parents
            Dim allParents = GetFileAssociationLites(uniqueParents, versionGatheringOption, includeHidden, Nothing, Nothing, includeAttachments, True, False, False)

            ' Filter out generated associations where Parent = Attachment (only want to get 1. level associations for Child)
            Dim filteredParents = allParents.Where(Function(fa) fa.RefId = Nothing OrElse fa.Typ = FileAssociationTypeEnum.Attachment)

            ' Get unique files associated to Object
            Dim allFiles = filteredParents.Select(Function(file) file.GetFileIteration(Connection)).ToArray()

            ' Remove duplicates
            allFiles.RemoveDuplicates()

            Return allFiles
        Else
            ' No association remains after the filter, so there are no parents to look up.
            Return Enumerable.Empty(Of FileIteration)
        End If
    End Function

    ''' <summary>
    ''' Always shows the progress dialog, because showProgress keeps its default. The local full
    ''' paths are put on the clipboard as a copy operation and returned in download order.
    ''' </summary>
    Public Function DownloadFilesToTempAndAddToClipboard(ents As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)) As IEnumerable(Of String)
        Dim result = DownloadFilesToTempProgress(ents).FileResults.Select(Function(x) x.LocalPath.FullPath).ToArray()

        FileService.AddToClipboard(result, AddToClipboard.Copy)

        Return result
    End Function

    ''' <summary>
    ''' Download <paramref name="ents"/> to a new random folder in the temp path
    ''' </summary>
    Public Function DownloadFilesToTempProgress(ByVal ents As IEnumerable(Of IEntity),
                                            Optional showProgress As Boolean = True,
                                            Optional ByRef rootDownloadPath As String = Nothing) As AcquireFilesResults

        ' GetRandomFileName gives a new folder name on each call, so separate downloads never
        ' share a folder. The optional ByRef rootDownloadPath reports this folder back to the
        ' caller.
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
        FileService.CreateDir(path, False) 'Alttemp messed this up
        rootDownloadPath = path

        ' AcquireFiles(FILENAME_MASTER) > Depends on preexistential name for file link!
        ' So files can't be downloaded fx. sage1.txt and sage2.txt > Pass jobInputDir through from parent downloader function

        If showProgress Then
            ' The dialog is parented to the current process's main window handle.
            Dim settings As New ProgressAcquireFilesSettings(Connection, Process.GetCurrentProcess().MainWindowHandle, "Downloading files", True)
                With settings

                    ' ForceOverwriteAll replaces any local file already present, with no prompt.
                    .OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
                    .DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
                    .LocalPath = path.ToFolderPathAbsolute()

                    .AddEntityToAcquire(ents)
                End With

            ' Runs the acquisition through the Forms library, which shows the progress dialog
            ' before returning the results.
            Dim result = VDF.Vault.Forms.Library.AcquireFiles(settings)

            ' Changed to normal for deleting later
            Dim downloaded As List(Of String) = result.FileResults.Select(Function(x) x.LocalPath.FullPath).ToArray.ToList
            ' SetAttributes throws if a listed path does not exist on disk, so a result without a
            ' local file stops this loop.
            downloaded.ForEach(Sub(x)
                                   System.IO.File.SetAttributes(x, FileAttributes.Normal)
                               End Sub)

            Return result
        Else
            ' Settings and perform 
            Dim settings As New AcquireFilesSettings(Connection, True)
                With settings

                    .OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
                    .DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
                    .LocalPath = path.ToFolderPathAbsolute()

                    .AddEntityToAcquire(ents)
                End With

            ' Same settings as the dialog branch, but acquired directly through FileManager with
            ' no UI.
            Dim result = Connection.FileManager.AcquireFiles(settings)

            ' Changed to normal for deleting later
            Dim downloaded As List(Of String) = result.FileResults.Select(Function(x) x.LocalPath.FullPath).ToArray.ToList
            downloaded.ForEach(Sub(x) System.IO.File.SetAttributes(x, FileAttributes.Normal))

            Return result
        End If
    End Function

    ''' <summary>
    ''' Returns the first-level children, plus attachments when requested, of one parent.
    ''' GetFilesByIterationIds loads the exact child iterations named by the associations, whereas
    ''' GetUniqueParents asks for the latest parent files.
    ''' </summary>
    Function GetFileChildren(parentFile As FileIteration,
                             includeAttachments As Boolean,
                             versionGatheringOption As VersionGatheringOption) As IEnumerable(Of FileIteration)

        Dim fileAssociations = GetFileAssociationLites(
                parentFile.ToSingleArray(),
                versionGatheringOption,
                False, False, False, includeAttachments, True, False, True).Where(Function(ex) ex.RefId = Nothing OrElse ex.Typ = FileAssociationTypeEnum.Attachment).ToArray()

        Dim allFiles = Connection.FileManager.GetFilesByIterationIds(fileAssociations.Select(Function(r) r.CldFileId).ToArray()).Values.ToArray()

        allFiles.RemoveDuplicates()

        Return allFiles
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException when the entity is not a FileIteration.
    ''' </summary>
    Function GetFileChildren(parentFile As IEntity,
                             includeAttachments As Boolean,
                             versionGatheringOption As VersionGatheringOption) As IEnumerable(Of FileIteration)
        Return GetFileChildren(DirectCast(parentFile, FileIteration), includeAttachments, versionGatheringOption)
    End Function

    ''' <summary>
    ''' Wraps the web-service File in a FileIteration bound to Connection before delegating.
    ''' </summary>
    Function GetFileChildren(parentFile As ACW.File,
                             includeAttachments As Boolean,
                             versionGatheringOption As VersionGatheringOption) As IEnumerable(Of FileIteration)
        Return GetFileChildren(New FileIteration(Connection, parentFile), includeAttachments, versionGatheringOption)
    End Function

    ''' <summary>
    ''' Fetches the latest associations for the entity's master id. Parent associations are
    ''' requested with type None and child associations with All, so only child links come back.
    ''' Only the first array is read, since exactly one master id is sent.
    ''' </summary>
    Function GetLatestFileAssociations(ent As IEntity, releaseBiased As Boolean) As IEnumerable(Of FileAssocParam)
        Dim source As IEnumerable(Of FileAssocParam) = Enumerable.Empty(Of FileAssocParam)()
        Dim fileAssociationArray As FileAssocArray = Enumerable.FirstOrDefault(Of FileAssocArray)(Connection.WebServiceManager.DocumentService.GetLatestFileAssociationsByMasterIds(New Long(0) {ent.EntityMasterId}, FileAssociationTypeEnum.None, False, FileAssociationTypeEnum.All, False, False, True, releaseBiased))
        If fileAssociationArray.FileAssocs IsNot Nothing Then
            ' Copies type, child file id, source, reference id and expected vault path into
            ' FileAssocParam objects. Source stays the empty sequence when FileAssocs is Nothing.
            source = Enumerable.ToArray(Of FileAssocParam)(Enumerable.[Select](Of FileAssoc, FileAssocParam)(fileAssociationArray.FileAssocs, Function(ByVal a As FileAssoc) New FileAssocParam() With {
.Typ = a.Typ,
.CldFileId = a.CldFile.Id,
.Source = a.Source,
.RefId = a.RefId,
.ExpectedVaultPath = a.ExpectedVaultPath
}))
        End If

        Return source
    End Function

    ''' <summary>
    ''' The first element's type picks the branch, and the rest are handled as the same type. An
    ''' empty sequence makes First throw InvalidOperationException, and entities that are neither
    ''' files nor folders are skipped silently.
    ''' </summary>
    Public Sub DeleteEntitiesUnconditionally(ents As IEnumerable(Of IEntity))
        If TypeOf Enumerable.First(Of IEntity)(ents) Is FileIteration Then
            ' Groups files by FolderId so that each folder takes one delete call. For example, two
            ' files in folder 10 and one in folder 20 give two calls.
            For Each group In ents.Select(Function(ent) ent).GroupBy(Function(ent) DirectCast(ent, FileIteration).FolderId, Function(FolderId, a) New With {
                    Key FolderId,
                    Key .Group = a
                    })
                Connection.WebServiceManager.DocumentService.DeleteFilesFromFolderUnconditional(Enumerable.ToArray(Of Long)(Enumerable.[Select](Of IEntity, Long)(group.[Group], Function(ByVal e As IEntity) e.EntityMasterId)), group.FolderId)
            Next
        ElseIf TypeOf Enumerable.First(Of IEntity)(ents) Is VDF.Vault.Currency.Entities.Folder Then
            For Each ent In ents
                ' Deletes each folder together with everything below it.
                Connection.WebServiceManager.DocumentService.DeleteFolderHierarchy(ent.EntityIterationId)
            Next
        End If
    End Sub

    '''<summary> 
    ''' Only deleting files on vault
    ''' </summary>
    Public Sub DeleteFiles(ByVal ents As IEnumerable(Of ACW.File))

        ' Any answer other than Yes returns before anything is deleted.
        If System.Windows.MessageBox.Show("Unconditionally delete all selected files from vault [they will be permanently deleted]?", "Delete file(s)?", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Exclamation) <> System.Windows.MessageBoxResult.Yes Then

            Exit Sub

        End If

        For Each ent In ents
            ' Takes the first folder returned for the master id and deletes the file only from
            ' that folder.
            Dim folder = Connection.WebServiceManager.DocumentService.GetFoldersByFileMasterId(ent.MasterId).First()
            Connection.WebServiceManager.DocumentService.DeleteFileFromFolderUnconditional(ent.MasterId, folder.Id)
        Next

    End Sub

    ''' <summary>
    ''' Single-file wrapper, so the confirmation dialog is still shown.
    ''' </summary>
    Public Sub DeleteFile(ent As ACW.File)
        DeleteFiles(New ACW.File() {ent})
    End Sub

    ''' <summary>
    ''' Deletes downloaded copies from local disk. With ignorerErrors set, failures are swallowed
    ''' and the loop goes on. Otherwise the first failure is rethrown as a plain Exception carrying
    ''' only the message, and the remaining files are left in place.
    ''' </summary>
    Public Sub DeleteFiles(ByVal filesToDelete As IEnumerable(Of FileAcquisitionResult), ignorerErrors As Boolean)
        filesToDelete.ToList.ForEach(Sub(deleteThis As FileAcquisitionResult)
                                         Try
                                             System.IO.File.Delete(deleteThis.LocalPath.FullPath) ' Fails with Alttemp path
                                         Catch ex As Exception
                                             If Not ignorerErrors Then Throw New Exception(ex.Message)
                                         End Try
                                     End Sub)
    End Sub

    Public Sub DeleteFiles(ByVal jobData As JobData, ignorerErrors As Boolean)
        ' A missing job means there is nothing to clean up.
        If jobData Is Nothing Then Exit Sub
        DeleteFiles(jobData.DownloadedFiles, ignorerErrors)
    End Sub

    ''' <summary>
    ''' Walks the slash-separated vault path from the root, reusing existing folders and creating
    ''' missing ones. It returns the deepest folder, or the root when the path has no slash.
    ''' </summary>
    Public Function CreateFolder(fullPath As String, Optional isLibrary As Boolean = False) As VDF.Vault.Currency.Entities.Folder
        Dim _folder As ACW.Folder = Connection.FolderManager.RootFolder
        Dim fullNamePieces = fullPath.Split("/")

        ' Index 0 is skipped because the walk starts at the root folder. For example,
        ' "$/Designs/Parts" looks up "$/Designs" and then "$/Designs/Parts".
        For i = 1 To fullNamePieces.Count - 1
            Dim current = fullNamePieces(i)

            Try
                _folder = Connection.WebServiceManager.DocumentService.GetFolderByPath((_folder.FullName & "/" & current))
            Catch ex As Exception
                _folder = Connection.WebServiceManager.DocumentService.AddFolder(current, _folder.Id, isLibrary)
            End Try

        Next

        Return New VDF.Vault.Currency.Entities.Folder(Connection, _folder)
    End Function

#End Region

End Class
End Namespace
