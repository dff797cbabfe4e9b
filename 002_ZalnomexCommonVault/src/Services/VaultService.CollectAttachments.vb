' Collects attachment files for a selection of Vault entities that share one entity class, then
' optionally downloads, renames, zips or moves them and puts them on the clipboard.
' CollectAttachments first resolves the parent entities and filters them by the collector's parent
' conditions. With recursion, parents are a file's dependencies and drawings, an item's files, or
' the files in a folder and its subfolders; without it, parents are the item files or the
' selection itself. It then gathers each file parent's attachments, optionally keeping only those
' whose State and Revision match the parent, and filters them by the attachment conditions. Parent
' properties go into the shared AttachmentsAndParent.AllParentsProperties before any download, and
' the filtered attachments are the function's result.
Imports System.IO
Imports System.IO.Compression
Imports System.Linq.Expressions
Imports System.Web
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Results
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils

Namespace Services
Partial Public Class VaultService

    ''' <summary>
    ''' Returns the attachments that passed the attachment conditions, whether or not
    ''' downloadAndAddToClipboard is set. It returns an empty sequence for an empty selection or
    ''' when the zip name prompt is cancelled. attachmentCollector must not be Nothing, since its
    ''' flags are read unconditionally.
    ''' </summary>
    Public Function CollectAttachments(selectedEntities As IEnumerable(Of IEntity), attachmentCollector As AttachmentCollectorBase, downloadAndAddToClipboard As Boolean, showStatusDialog As Boolean) As IEnumerable(Of IEntity)
        Dim collectedEntities As New List(Of IEntity)
        If Not selectedEntities.Any() Then
            Return Enumerable.Empty(Of IEntity)()
        End If

        ' Mixed classes are rejected: selecting one FILE and one ITEM gives two distinct server
        ' ids, so the method throws before collecting anything.
        If selectedEntities.Select(Function(x) x.EntityClass.ServerId).Distinct().Count() <> 1 Then
            Throw New Exception(String.Format("Not all parent entities of same entityId in {0}", NameOf(CollectAttachments)))
        End If

        If attachmentCollector.Recurce Then
            For Each entity As IEntity In selectedEntities
                Select Case entity.EntityClass.ServerId
                    Case "FILE"
                        ' Only the selected file's dependencies and drawings, at their latest
                        ' versions, become parents; the selected file itself is not included.
                        Dim relations As New FileRelations(entity, VersionGatheringOption.Latest)
                        Dim related As IEnumerable(Of IEntity) = ValidateConditions(relations.Dependencies.Concat(relations.Drawings).ToArray(), attachmentCollector.ParentPropertyConditionLists).ToConditionMetEntities()
                        If related.Any() Then
                            collectedEntities.AddRange(related)
                        End If
                    Case "ITEM"
                        Dim relations As New ItemRelations(entity)
                        Dim itemFiles As New List(Of FileIteration)
                        If relations.BomFileAssocs.Any() Then
                            ' Files associated through the item's BOM are fetched at their latest
                            ' version and joined with the item's own latest files below.
                            itemFiles.AddRange(Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(relations.BomFileAssocs.ToFileIds()).ToFileIterations())
                        End If
                        Dim latestFiles As IEnumerable(Of FileIteration) = GetItemLatestFiles(entity.ToSingleArray())
                        If latestFiles.Any() Then
                            itemFiles.AddRange(latestFiles)
                        End If
                        Dim files As FileIteration() = itemFiles.ToArray()
                        Dim related As IEnumerable(Of IEntity)
                        files.RemoveDuplicates()
                        related = ValidateConditions(files, attachmentCollector.ParentPropertyConditionLists).ToConditionMetEntities()
                        If related.Any() Then
                            collectedEntities.AddRange(related)
                        End If
                    Case "FLDR"
                        Dim folders As New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder)
                        folders.Add(entity.ToFolder())
                        ' The True argument asks for the whole subfolder tree, so the parent
                        ' folder and every nested folder are checked against the parent
                        ' conditions.
                        Dim subFolders = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(entity.EntityIterationId, True)
                        If subFolders IsNot Nothing AndAlso subFolders.Any() Then
                            folders.AddRange(subFolders.ToFolders())
                        End If
                        Dim validFolders As IEnumerable(Of IEntity) = ValidateConditions(folders.ToArray(), attachmentCollector.ParentPropertyConditionLists).ToConditionMetEntities()
                        If validFolders.Any() Then
                            ' Folders without files come back with Files set to Nothing and are
                            ' skipped. The files found are added as parents directly, without a
                            ' second pass through the parent conditions.
                            Dim folderFiles As IEnumerable(Of FileIteration) = Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderIds(validFolders.ToIds(), False).Where(Function(x) x.Files IsNot Nothing).SelectMany(Function(x) x.Files).ToArray().ToFileIterations()
                            If folderFiles.Any() Then
                                collectedEntities.AddRange(folderFiles)
                            End If
                        End If
                    Case Else
                        Throw New Exception(String.Format("Entity class not supported for collect attachments {0}", entity.EntityClass.ServerId))
                End Select
            Next
        Else
            ' This branch switches on EntityClass.Id, while the recursive branch uses ServerId.
            Select Case selectedEntities.First().EntityClass.Id
                Case "ITEM"
                    Dim latestFiles As IEnumerable(Of FileIteration) = GetItemLatestFiles(selectedEntities)
                    latestFiles.RemoveDuplicates()
                    Dim related As IEnumerable(Of IEntity) = ValidateConditions(latestFiles, attachmentCollector.ParentPropertyConditionLists).ToConditionMetEntities()
                    If related.Any() Then
                        collectedEntities.AddRange(related)
                    End If
                Case Else
                    ' Non-item selections become parents themselves. Only FILE parents yield
                    ' attachments later, so a non-recursive folder selection ends with no
                    ' attachments.
                    Dim related As IEnumerable(Of IEntity) = ValidateConditions(selectedEntities, attachmentCollector.ParentPropertyConditionLists).ToConditionMetEntities()
                    If related.Any() Then
                        collectedEntities.AddRange(related)
                    End If
            End Select
        End If

        Dim fileNames As New List(Of String)
        Dim attachmentsAndParents As New List(Of AttachmentsAndParent)
        Dim attachments As IEnumerable(Of IEntity) = Enumerable.Empty(Of IEntity)()
        Dim downloadFolder As String = String.Empty

        If collectedEntities.Any() Then
            For Each parent As IEntity In collectedEntities
                Dim attachmentFiles As New List(Of FileIteration)
                ' Parents of any other class keep an empty list and are dropped by the Any check
                ' below.
                Select Case parent.EntityClass.ServerId
                    Case "FILE"
                        attachmentFiles = GetFileAttachments(parent.ToSingleArray(), True).ToList()
                End Select
                If attachmentCollector.ValidateState AndAlso attachmentFiles.Any() Then
                    ' An attachment stays only if its State equals the parent's. For example, a
                    ' Released parent with a Work in Progress attachment loses that attachment.
                    ' Object.Equals treats two Nothing values as equal.
                    attachmentFiles.RemoveAll(Function(x) Not Object.Equals(Connection.PropertyManager.GetPropertyValue(x, Connection.PropertyManager.GetPropertyDefinitionBySystemName("State"), Nothing), Connection.PropertyManager.GetPropertyValue(parent, Connection.PropertyManager.GetPropertyDefinitionBySystemName("State"), Nothing)))
                End If
                If attachmentCollector.ValidateRevision AndAlso attachmentFiles.Any() Then
                    attachmentFiles.RemoveAll(Function(x) Not Object.Equals(Connection.PropertyManager.GetPropertyValue(x, Connection.PropertyManager.GetPropertyDefinitionBySystemName("Revision"), Nothing), Connection.PropertyManager.GetPropertyValue(parent, Connection.PropertyManager.GetPropertyDefinitionBySystemName("Revision"), Nothing)))
                End If
                If attachmentFiles.Any() Then
                    attachmentsAndParents.Add(New AttachmentsAndParent(parent, attachmentFiles.ToArray()))
                End If
            Next

            If attachmentsAndParents.Any() Then
                ' An attachment shared by two parents appears twice in this flattened array, once
                ' per parent.
                Dim allAttachments As IEntity() = attachmentsAndParents.SelectMany(Function(x) x.Attachments).ToArray()
                attachments = ValidateConditions(allAttachments, attachmentCollector.AttachmentPropertyConditionLists).ToConditionMetEntities()
                ' Only FILE parents reach this list, so the first parent's class serves for all of
                ' them. All parents' properties are fetched in one call.
                Dim parentProperties As PropInst() = Connection.WebServiceManager.PropertyService.GetProperties(attachmentsAndParents.First().Parent.EntityClass.ServerId, attachmentsAndParents.Select(Function(x) x.Parent).ToIds(), Me(attachmentsAndParents.First().Parent.EntityClass.ServerId).ToIds())
                ' This is shared state on the type, overwritten by every call, so it reflects the
                ' most recent collection.
                AttachmentsAndParent.AllParentsProperties = parentProperties

                If downloadAndAddToClipboard Then
                    Dim downloadResults As AcquireFilesResults = DownloadFilesToTempProgress(attachments, True, downloadFolder)
                    ' Clearing the downloaded files' attributes, such as read-only, lets the later
                    ' moves and deletes operate on them.
                    downloadResults.FileResults.ToList().ForEach(Sub(x) System.IO.File.SetAttributes(x.LocalPath.FullPath, FileAttributes.Normal))

                    If attachmentCollector.NamingScheme IsNot Nothing Then
                        ' A fresh random temp folder keeps renamed files apart from the download
                        ' folder's structure.
                        Dim renameFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
                        FileService.CreateDir(renameFolder, False)
                        For Each attachment As IEntity In attachments
                            ' When an attachment belongs to several parents, the first parent in
                            ' the list supplies the name and properties.
                            Dim owner As AttachmentsAndParent = attachmentsAndParents.First(Function(x) x.Attachments.Any(Function(a) a.EntityIterationId = attachment.EntityIterationId))
                            Dim ownerProperties As PropInst() = parentProperties.Where(Function(x) x.EntityId = owner.Parent.EntityIterationId).ToArray()
                            ' First throws if the download results lack this attachment's
                            ' iteration id.
                            Dim downloadResult As FileAcquisitionResult = downloadResults.FileResults.First(Function(x) x.File.EntityIterationId = attachment.EntityIterationId)
                            Dim newFileName As String = NamingSchemeService.GetNameByNameScheme(attachmentCollector.NamingScheme, downloadResult.LocalPath.FullPath, owner.Parent, ownerProperties)
                            newFileName = Path.Combine(renameFolder, newFileName)
                            FileService.MoveFile(downloadResult.LocalPath.FullPath, newFileName, False)
                            ' If two attachments produce the same scheme name, only the first path
                            ' is recorded. fileNames and the owner's list then each hold that name
                            ' once.
                            If Not fileNames.Contains(newFileName) Then
                                fileNames.Add(newFileName)
                                owner.AttachmentFullFileNames.Add(newFileName)
                            End If
                        Next
                    Else
                        For Each downloadResult As FileAcquisitionResult In downloadResults.FileResults
                            fileNames.Add(downloadResult.LocalPath.FullPath)
                            ' Each downloaded path is credited to the first parent that lists the
                            ' file's iteration id.
                            attachmentsAndParents.First(Function(x) x.Attachments.Any(Function(a) a.EntityIterationId = downloadResult.File.EntityIterationId)).AttachmentFullFileNames.Add(downloadResult.LocalPath.FullPath)
                        Next
                    End If

                    If TypeOf attachmentCollector Is AttachmentCollectorPdf Then
                        CollectPdfAttachments(DirectCast(attachmentCollector, AttachmentCollectorPdf), attachmentsAndParents, fileNames)
                    End If

                    If fileNames.Any() AndAlso attachmentCollector.Zip Then
                        ' The prompt proposes the first collected file's name without its
                        ' extension. For example, Bracket.pdf suggests Bracket.
                        Dim userInput = DialogService.GetStringFromUser("Enter name for zipfile", Path.GetFileNameWithoutExtension(fileNames.First()))
                        ' A cancelled prompt returns at once, so the status dialog is skipped and
                        ' downloaded files stay where they are.
                        If userInput.Item1 <> Common.Enums.DialogResult.OK Then
                            Return Enumerable.Empty(Of IEntity)()
                        End If
                        Dim zipFileName As String = userInput.Item2
                        ' The user's text plus .zip is placed in a new temp folder. For example,
                        ' entering Order gives <newtemp>\Order.zip.
                        zipFileName = Path.Combine(FileService.GetNewTempFolderFullName(), zipFileName) & ".zip"
                        ' The pattern has no wildcard, so it matches only directories named
                        ' exactly _V anywhere below the download folder.
                        Dim versionFolders As String() = Directory.GetDirectories(downloadFolder, "_V", SearchOption.AllDirectories)
                        If versionFolders IsNot Nothing AndAlso versionFolders.Any() Then
                            versionFolders.ToList().ForEach(Sub(x)
                                                                Dim folderInfo As New DirectoryInfo(x)
                                                                ' A _V directory is deleted only when it is both
                                                                ' hidden and its path ends in \_V.
                                                                If folderInfo.Attributes.HasFlag(FileAttributes.Hidden) AndAlso x.EndsWith("\_V") Then
                                                                    FileService.DeleteDir(x)
                                                                End If
                                                            End Sub)
                        End If
                        Dim zipSourceFolder As String = FileService.GetNewTempFolderFullName()
                        For Each fileName As String In fileNames
                            ' Files are flattened into one folder by file name, so the folder
                            ' structure from the download is not kept inside the zip.
                            Dim targetFileName As String = Path.Combine(zipSourceFolder, Path.GetFileName(fileName))
                            FileService.MoveFile(fileName, targetFileName, False)
                        Next
                        ' The zip contains the flattened files of zipSourceFolder.
                        ZipFile.CreateFromDirectory(zipSourceFolder, zipFileName)
                        If attachmentCollector.CopyToTarget Then
                            Dim targetZipFileName As String = Path.Combine(attachmentCollector.CopyToTargetPath, Path.GetFileName(zipFileName))
                            ' The zip is moved rather than copied, and the clipboard then points
                            ' at its new location.
                            FileService.MoveFile(zipFileName, targetZipFileName, False)
                            zipFileName = targetZipFileName
                        End If
                        FileService.AddToClipboard(zipFileName.ToSingleArray(), Common.Enums.AddToClipboard.Copy)
                        ' The download and staging folders are removed, while the zip itself
                        ' remains for the clipboard.
                        FileService.DeleteDir(downloadFolder)
                        FileService.DeleteDir(zipSourceFolder)
                    Else
                        If attachmentCollector.CopyToTarget Then
                            Dim targetFileNames As New List(Of String)
                            For Each fileName As String In fileNames
                                Dim targetFileName As String = Path.Combine(attachmentCollector.CopyToTargetPath, Path.GetFileName(fileName))
                                ' Files land flat in the target folder. fileNames is replaced so
                                ' the clipboard receives the target paths.
                                FileService.MoveFile(fileName, targetFileName, False)
                                targetFileNames.Add(targetFileName)
                            Next
                            fileNames = targetFileNames
                        End If
                        FileService.AddToClipboard(fileNames.ToArray(), Common.Enums.AddToClipboard.Copy)
                    End If
                End If
            End If
        End If

        ' The count reflects local files gathered in fileNames. It is zero when nothing was
        ' downloaded, even if attachments were found.
        If showStatusDialog Then
            System.Windows.MessageBox.Show(String.Format("Downloaded: {0}", fileNames.Count), "Download success", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
        End If
        ' The conditioned attachments are returned even when no download took place.
        Return attachments
    End Function

End Class
End Namespace
