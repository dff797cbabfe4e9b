' Gathers Vault file entities with their property values, and downloads files through the Vault
' client framework. GetVaultEntities reads every file iteration under a folder and fetches
' properties and folders in batches of 990. It builds one EntityInformation per file, with a
' name-to-value dictionary of its properties. The acquire and download methods each fill an
' AcquireFilesSettings with a fixed mix of overwrite, remote-site sync and relationship-gathering
' options, then pass it to Connection.FileManager.AcquireFiles or to the Forms library dialogs.
' DownloadEntities picks one of the three version presets, and GetFileAssociationLites reads file
' associations without downloading anything.
Imports System.IO
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Utils
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports ACW = Autodesk.Connectivity.WebServices
Imports Connection = Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency.Connection
Imports DM = Autodesk.Connectivity.WebServices
Imports File = Autodesk.Connectivity.WebServices.File
Imports VDF = Autodesk.DataManagement.Client.Framework
Namespace Services
Partial Public Class VaultService

    ''' <summary>
    ''' Returns one EntityInformation per file iteration from GetAllFiles, in batch order, each with
    ''' its full Vault path, its raw property instances and a dictionary keyed by property display
    ''' name. Passing no rootFolderPath hands Nothing straight to GetAllFiles.
    ''' </summary>
    Public Function GetVaultEntities(Optional rootFolderPath As String = Nothing) As List(Of EntityInformation)
        Dim vaultEntities As New List(Of EntityInformation)
        Dim allFileIterations = GetAllFiles(rootFolderPath, False, True)

        ' Only file property definitions with IsAct set are requested. Their DispName values
        ' become the property names that GetPropertyValues is asked for.
        Dim propertyDefinitions = Me("FILE").
                Where(Function(propertyDefinition) propertyDefinition.IsAct).
                Select(Function(propertyDefinition) propertyDefinition.DispName)

        Dim propDisplayNames As String() = propertyDefinitions.ToArray

        ' Batches hold at most 990 files, so 2,500 files become batches of 990, 990 and 520. Each
        ' batch makes one property call and one folder call, not one per file.
        For Each batch In allFileIterations.Split(990)
            ' Materialized into a list once per batch, because it is searched again for every file
            ' in the inner loop.
            Dim propertyValues = GetPropertyValues(batch, propDisplayNames).ToList()

            '=== Grab all folders
            Dim folderDict = Connection.FolderManager.GetFoldersByIds(batch.Select(Function(x) CType(x, FileIteration).FolderId).ToArray)

            For Each vaultEntity In batch
                Dim eInfo = New EntityInformation

                With eInfo
                    .Entity = vaultEntity

                    ' Searched by FolderId with First rather than by key lookup. First throws
                    ' InvalidOperationException if the folder call returned no entry for that id.
                    ' The path joins folder and file name with a slash, so folder "$/Designs" and
                    ' file "A.ipt" give "$/Designs/A.ipt".
                    Dim vaultFolder = folderDict.First(Function(test) test.Key = CType(vaultEntity, FileIteration).FolderId)
                    .VaultFullName = $"{vaultFolder.Value.FullName}/{CType(vaultEntity, FileIteration).EntityName}"
                    ' Property values are matched to the file by EntityIterationId. A file with no
                    ' entry in the batch result makes First throw.
                    .PropertyValues = propertyValues.
                            First(Function(prop) prop.Key.EntityIterationId = vaultEntity.EntityIterationId).
                            Value.ToArray

                    '=== Create dictionary of key/values for properties for this file.
                    '=== In essence a single row of the excel sheet
                    For Each [property] As PropInst In .PropertyValues
                        ' The display name is resolved by PropDefId within the entity class's
                        ' definitions. When two definitions share a name, the first value is kept
                        ' and each later one is only written to the debug output.
                        Dim propertyName = Me(.Entity.EntityClass.ServerId).First(Function(propDef) propDef.Id = [property].PropDefId).DispName
                        ' The dictionary key is the display name, not the definition id, so two
                        ' definitions with the same name collapse to one entry.
                        If Not .PropertyValuesDictionary.ContainsKey(propertyName) Then
                            .PropertyValuesDictionary.Add(propertyName, [property].Val)
                        Else
                            'Else triggers on second occurrence of Title propery
                            Diagnostics.Debug.WriteLine($"Key already in dict: {propertyName}")
                        End If
                    Next
                    ' Extension keeps the leading dot and is upper-cased, so "part.ipt" gives
                    ' ".IPT". A name with no extension gives an empty string.
                    eInfo.Name = CType(vaultEntity, FileIteration).EntityName
                    eInfo.Extension = IO.Path.GetExtension(CType(vaultEntity, FileIteration).EntityName).ToUpper
                End With

                vaultEntities.Add(eInfo)
            Next

        Next

        Return vaultEntities
    End Function

    ''' <summary>
    ''' Acquires the file and, recursively, its children, library contents and attachments,
    ''' gathering release-biased revisions. Local copies are always overwritten, and the remote site
    ''' is always synced.
    ''' </summary>
    Public Function AcquireFilesRevision(ent As File, action As AcquireFilesSettings.AcquisitionOption) _
                                    As IEnumerable(Of FileAcquisitionResult)
        Dim setts As New AcquireFilesSettings(Connection, True)
        setts.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
        setts.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeAttachments = True
        setts.OptionsResolution.UpdateReferencesModel.ForceUpdateOfTargetFilePaths = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        ' Of the three preset methods, only this one sets ReleaseBiased to True.
        setts.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Currency.VersionGatheringOption.Revision
        Return AcquireFiles(ent:=ent, setts:=setts, action:=action)
    End Function

    ''' <summary>
    ''' Same options as AcquireFilesRevision except that it gathers the latest versions, without
    ''' release bias.
    ''' </summary>
    Public Function AcquireFilesLatest(ent As File, action As AcquireFilesSettings.AcquisitionOption) _
                                    As IEnumerable(Of FileAcquisitionResult)
        Dim setts As New AcquireFilesSettings(Connection, True)
        setts.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
        setts.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeAttachments = True
        setts.OptionsResolution.UpdateReferencesModel.ForceUpdateOfTargetFilePaths = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
        setts.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Currency.VersionGatheringOption.Latest
        Return AcquireFiles(ent:=ent, setts:=setts, action:=action)
    End Function

    ''' <summary>
    ''' Same options as AcquireFilesLatest except that it gathers the actual versions that the
    ''' relationships point to.
    ''' </summary>
    Public Function AcquireFilesActual(ent As File, action As AcquireFilesSettings.AcquisitionOption) _
                                    As IEnumerable(Of FileAcquisitionResult)
        Dim setts As New AcquireFilesSettings(Connection, True)
        setts.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
        setts.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.IncludeAttachments = True
        setts.OptionsResolution.UpdateReferencesModel.ForceUpdateOfTargetFilePaths = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        setts.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
        setts.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Currency.VersionGatheringOption.Actual
        Return AcquireFiles(ent:=ent, setts:=setts, action:=action)
    End Function

    ''' <summary>
    ''' Shared end point of the three preset methods, which pass no targetFolder. Only a non-null
    ''' targetFolder creates the directory and replaces the settings' LocalPath. Otherwise the path
    ''' the settings were built with is kept.
    ''' </summary>
    Public Function AcquireFiles(
            ent As File, setts As AcquireFilesSettings, action As AcquireFilesSettings.AcquisitionOption,
            Optional targetFolder As String = Nothing) As IEnumerable(Of FileAcquisitionResult)
        If targetFolder IsNot Nothing Then
            FileService.CreateDir(targetFolder, False)
            setts.LocalPath = targetFolder.ToFolderPathAbsolute()
        End If
        ' The action is set both as the default and on the added file, so related files gathered
        ' through relationships get the same action.
        setts.DefaultAcquisitionOption = action
        setts.AddFileToAcquire(New FileIteration(Connection, ent), action)
        Dim result = Connection.FileManager.AcquireFiles(setts)

        ' A null or empty FileResults becomes an empty sequence, so callers can enumerate the
        ' result without a null check.
        If result.FileResults IsNot Nothing AndAlso result.FileResults.Any() Then
            Return result.FileResults
        End If
        Return Enumerable.Empty(Of FileAcquisitionResult)()
    End Function

    ''' <summary>
    ''' Wraps the single entity in an array for the list overload. It has no As clause, so its
    ''' result is typed Object rather than AcquireFilesResults.
    ''' </summary>
    Public Function AcquireEntitiesInteractive(ent As IEntity, Optional parent As IntPtr = Nothing, Optional windowText As String = "")
        Return AcquireEntitiesInteractive(New IEntity() {ent}, parent, windowText)
    End Function

    Public Function AcquireEntitiesInteractive(
            ents As IEnumerable(Of IEntity), Optional parent As IntPtr = Nothing, Optional windowText As String = "") _
            As AcquireFilesResults
        ' The default caption uses the first entity's name. An empty list gives the caption "Open:
        ' ", since ?. yields Nothing.
        If String.IsNullOrEmpty(windowText) Then
            windowText = $"Open: {ents.FirstOrDefault()?.EntityName}"
        End If
        Dim acquireSettings As New Forms.Settings.InteractiveAcquireFileSettings(Connection, parent, windowText, True)
        acquireSettings.AddEntityToAcquire(ents)
        Dim res = Forms.Library.AcquireFiles(acquireSettings)
        ' Only the first acquired file is opened, by handing its local path to Process.Start, even
        ' when several files were acquired.
        If res.FileResults.Any Then
            Diagnostics.Process.Start(res.FileResults.First().LocalPath.FullPath)
        End If
        Return res
    End Function


    ''' <summary>
    ''' Single-entity wrapper around AcquireFilesProgress, with the same "Download" default caption.
    ''' </summary>
    Public Function AcquireFileProgress(
            ent As IEntity, Optional parent As IntPtr = Nothing, Optional windowText As String = "Download") _
            As AcquireFilesResults
        Return AcquireFilesProgress(New IEntity() {ent}, parent, windowText)
    End Function

    ''' <summary>
    ''' Downloads the entities in a progress dialog. The overwrite rule depends on the local edit
    ''' state of each entity, read through GetEntityStates.
    ''' </summary>
    Public Function AcquireFilesProgress(
            ents As IEnumerable(Of IEntity), Optional parent As IntPtr = Nothing, Optional windowText As String = "Download") _
            As AcquireFilesResults

        Dim acquireSettings As New Forms.Settings.ProgressAcquireFilesSettings(Connection, parent, windowText, True)
        Dim entityStates = GetEntityStates(ents)
        ' NoOverwrite is used when any entity has local edits, so local changes are kept.
        ' Only when no entity has local edits are all overwritten. An empty list
        ' takes the ForceOverwriteAll branch, because Any is False on no items.
        If entityStates.Any(Function(val) val.Item2.Status.LocalEditsState = EntityStatus.LocalEditsStateEnum.HasLocalEdits) Then
            'Local only... probably a new version
            acquireSettings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.NoOverwrite
        Else
            acquireSettings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
        End If

        ' The default action is Download, and each entity is added with it, unlike the interactive
        ' variant, which leaves the choice to its dialog.
        acquireSettings.DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
        acquireSettings.AddEntityToAcquire(ents)

        Return Forms.Library.AcquireFiles(acquireSettings)
    End Function

    ''' <summary>
    ''' Downloads only the given entities at their latest version. Every relationship flag is off,
    ''' so no children, parents, library files or documentation come along, and local copies are
    ''' always overwritten.
    ''' </summary>
    Public Function DownloadEntitiesLatest(ents As IEnumerable(Of IEntity)) As AcquireFilesResults
        Try
            ' Pending window messages are processed first, so the UI can repaint before the
            ' blocking acquire call.
            System.Windows.Forms.Application.DoEvents()
            Dim settings = New AcquireFilesSettings(Connection, True)
            settings.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
            settings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
            settings.DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
            settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeParents = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeRelatedDocumentation = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseParents = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
            settings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Currency.VersionGatheringOption.Latest

            settings.AddEntityToAcquire(ents)
            Return Connection.FileManager.AcquireFiles(settings)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts the entity to a File and downloads it with the preset that matches
    ''' versionGathering. No target folder is passed, so each preset's default local path is used.
    ''' </summary>
    Public Function DownloadEntities(ent As IEntity, versionGathering As Currency.VersionGatheringOption) _
            As IEnumerable(Of FileAcquisitionResult)
        Dim aFile As File = ent.ToFileIteration
        Select Case versionGathering
            Case Currency.VersionGatheringOption.Actual
                Return AcquireFilesActual(ent:=aFile, action:=AcquireFilesSettings.AcquisitionOption.Download)

            Case Currency.VersionGatheringOption.Latest
                Return AcquireFilesLatest(ent:=aFile, action:=AcquireFilesSettings.AcquisitionOption.Download)

            Case Currency.VersionGatheringOption.Revision
                Return AcquireFilesRevision(ent:=aFile, action:=AcquireFilesSettings.AcquisitionOption.Download)

            ' Any other gathering option downloads nothing and returns an empty sequence.
            Case Else
                Return Enumerable.Empty(Of FileAcquisitionResult)()
        End Select


    End Function

    ''' <summary>
    ''' Downloads one entity at its latest version. The relationship flags are left as the settings
    ''' constructor set them. The overwrite choice defaults to ForceOverwriteAll, and targetFolder
    ''' works as in AcquireFiles.
    ''' </summary>
    Public Function DownloadFile(
            ent As IEntity, Optional targetFolder As String = Nothing,
            Optional overwriteOption As _
                AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions = _
                    AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll) _
            As IEnumerable(Of FileAcquisitionResult)
        Try
            Dim setts = New AcquireFilesSettings(Connection, True)
            setts.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
            setts.OptionsResolution.OverwriteOption = overwriteOption
            setts.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Currency.VersionGatheringOption.Latest
            setts.DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
            If targetFolder IsNot Nothing Then
                FileService.CreateDir(targetFolder, False)
                setts.LocalPath = targetFolder.ToFolderPathAbsolute()
            End If
            setts.AddFileToAcquire(ent, AcquireFilesSettings.AcquisitionOption.Download)
            Dim result = Connection.FileManager.AcquireFiles(setts)

            ' Like AcquireFiles, a null or empty FileResults becomes an empty sequence.
            If result.FileResults IsNot Nothing AndAlso result.FileResults.Any Then
                Return result.FileResults
            End If
            Return Enumerable.Empty(Of FileAcquisitionResult)()
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message has the entity name and
            ' the ToErrorDescription form of the original message. The original exception is not
            ' attached.
            Throw New Exception($"Download file failed {ent.EntityName} - {ex.Message.ToErrorDescription}")
        End Try
    End Function

    ''' <summary>
    ''' Reads the association tree for the given iterations without downloading. Library contents
    ''' are always included, and date and release bias are always off. By default it gathers
    ''' recursive children and leaves out parents, related documentation and attachments.
    ''' recurseParents only matters when includeParents is True.
    ''' </summary>
    Public Function GetFileAssociationLites(
            entities As IEnumerable(Of IEntity), gathering As Currency.VersionGatheringOption, includeHidden As Boolean,
            Optional includeParents As Boolean = False, Optional includeRelated As Boolean = False,
            Optional includeAttachments As Boolean = False, Optional includeChildren As Boolean = True,
            Optional recurseChildren As Boolean = True, Optional recurseParents As Boolean = True) _
            As IEnumerable(Of FileAssocLite)

        Dim fileAssocParam As New _
                FileRelationshipGatheringSettings() With {
                    .IncludeHiddenEntities = includeHidden,
                    .IncludeChildren = includeChildren,
                    .IncludeAttachments = includeAttachments,
                    .IncludeLibraryContents = True,
                    .IncludeParents = includeParents, .IncludeRelatedDocumentation = includeRelated,
                    .RecurseChildren = recurseChildren, .RecurseParents = recurseParents, .DateBiased = False,
                    .ReleaseBiased = False, .VersionGatheringOption = gathering
                }

        ' Only iteration ids are sent, so each entity's EntityIterationId selects which version
        ' the associations start from.
        Return Connection.FileManager.GetFileAssociationLites(entities.Select(Function(x) x.EntityIterationId).ToArray(), fileAssocParam)
    End Function

End Class
End Namespace
