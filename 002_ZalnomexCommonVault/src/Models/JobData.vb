' Holds the state of one job on the job processor: a Vault service built from the job's
' connection, the job, its entity and the Inventor server. Entity and EntityWorkFolderFullName are
' resolved on first read and then cached. DownloadEntity records what it fetched in
' DownloadedFiles. Dispose closes Inventor documents and deletes exactly those recorded files, so
' a download made any other way is not cleaned up.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Utils
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Inventor

Namespace Models
Public Class JobData
  Public Property VaultService As Services.VaultExplorer.VaultService
  Public Property Job As Autodesk.Connectivity.JobProcessor.Extensibility.IJob
  ''' <summary>
  ''' Starts empty so Dispose can loop over it even when nothing was downloaded.
  ''' </summary>
  Public Property DownloadedFiles As IEnumerable(Of FileAcquisitionResult) = Enumerable.Empty(Of FileAcquisitionResult)()
  Public Property Context As Autodesk.Connectivity.JobProcessor.Extensibility.IJobProcessorServices
  Public Property InventorServer As InventorServer
  Public Property Entity As IEntity
    Get
      ' Looked up from the job on first read; check-out, check-in and undo check-out replace it
      ' with the iteration they return.
      If _entity Is Nothing then _entity = VaultService.GetEntityByJob(Job)
      Return _entity
    End Get
    Set(value As IEntity)
      _entity = value
    End Set
  End Property
  Private Property _entity As IEntity = Nothing
  Public Property EntityWorkFolderFullName As String
    Get
      ' Computed only while the cache is blank and an entity exists. Reading Entity here may
      ' itself trigger the job lookup. FILE and FLDR entities map to their work-folder path, and
      ' any other class falls back to the entity name.
      If String.IsNullOrWhiteSpace(_entityWorkFolderFullName) AndAlso Entity IsNot Nothing Then
        Select Case Entity.EntityClass.ServerId
          case "FILE"
            _entityWorkFolderFullName = Entity.ToFileIteration().ToWorkFolderFullName()
          case "FLDR"
            _entityWorkFolderFullName = Entity.ToFolder().ToWorkFolderFullName()
          case else
            _entityWorkFolderFullName = Entity.EntityName
        End Select
      End If
      Return _entityWorkFolderFullName
    End Get
    Set(value As String)
      _entityWorkFolderFullName = value
    End Set
  End Property
  Private Property _entityWorkFolderFullName As String = String.Empty

  ''' <summary>
  ''' Both arguments arrive as Object and are cast here, so a context that is not
  ''' IJobProcessorServices makes the constructor throw InvalidCastException.
  ''' </summary>
  Public Sub New(context As Object, job As Object)
    Try
      VaultService = New Services.VaultExplorer.VaultService(CType(context, IJobProcessorServices).Connection)
      Me.Job = CType(job, Autodesk.Connectivity.JobProcessor.Extensibility.IJob)
      Me.Context = CType(context, IJobProcessorServices)
      Me.InventorServer = CType(Me.Context.InventorObject, InventorServer)

    Catch ex As Exception
      Throw
    End Try
  End Sub

  Public Sub DownloadEntity(jobProcessorExportFile As JobProcessorExportFileBase)
    ' Takes the export file's version gathering option and always includes references.
    Call DownloadEntity(jobProcessorExportFile.VersionGatheringOption, True)
  End Sub

  Public Sub DownloadEntity(Optional versionGathering As VersionGatheringOption = VersionGatheringOption.Latest, _
                            Optional includeReferences As Boolean = True)

    ' With references, the service gathers the file and its dependencies. Otherwise only the
    ' entity is acquired, cast directly to FileIteration, and local copies are force-overwritten.
    If includeReferences Then
      Me.DownloadedFiles = VaultService.DownloadEntities(Entity, versionGathering)
    Else
      'Download without References
      Dim acquireSettings As New AcquireFilesSettings(Me.VaultService.Connection, True)
      acquireSettings.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Always
      acquireSettings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
      acquireSettings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = versionGathering
      acquireSettings.DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download
      acquireSettings.AddFileToAcquire(CType(Entity, FileIteration), AcquireFilesSettings.AcquisitionOption.Download)
      Dim results As AcquireFilesResults = Me.VaultService.Connection.FileManager.AcquireFiles(acquireSettings)
      Me.DownloadedFiles = results.FileResults
    End If

    Dim syncFiles = Me.DownloadedFiles.ToList()
    ' Every downloaded file is set to Normal attributes, which clears read-only so later steps can
    ' edit it and Dispose can delete it.
    syncFiles.ForEach(Sub(x) Call System.IO.File.SetAttributes(x.LocalPath.FullPath, IO.FileAttributes.Normal))
  End Sub

  Public Sub CheckOutFile(Optional releaseBiased As Boolean = True)
    Me.Entity = Me.Entity.ToFileIteration().CheckOut()
  End Sub

  Public Sub CheckInFile(comment As String)
    ' Inventor documents are closed first so no file is held open during check-in.
    InventorServer.Documents.CloseAll()
    Me.Entity = Me.Entity.ToFileIteration().CheckIn(comment, True)
  End Sub

  Public Sub UndoCheckOutFile()
    Me.Entity = Me.Entity.ToFileIteration().UndoCheckOut
  End Sub

  ''' <summary>
  ''' Cleanup is best-effort: errors closing documents or deleting a file are swallowed so the
  ''' remaining files are still processed.
  ''' </summary>
  Public Sub Dispose(Optional pathsToExcludeFromDownloadedFilesCleanUp As IEnumerable(Of FilePath) = Nothing)

    Try
      If Not Me.InventorServer Is Nothing AndAlso Not Me.InventorServer.Documents Is Nothing Then
        Try
          Me.InventorServer.Documents.CloseAll()
        Catch
        End Try
      End If
    Catch
    End Try

    For Each acquiredFile In Me.DownloadedFiles
      Try
        ' AndAlso binds tighter than OrElse, so a file is kept when a StartsWith rule matches its
        ' path prefix or a Contains rule matches anywhere, both compared upper-cased. For example,
        ' StartsWith C:\Work\Lib keeps c:\work\lib\a.ipt.
        If pathsToExcludeFromDownloadedFilesCleanUp IsNot Nothing AndAlso pathsToExcludeFromDownloadedFilesCleanUp.Any(Function(excludedPath) _
                                                                                                                      excludedPath.FilePathValidator = FilePathValidator.StartsWith AndAlso acquiredFile.LocalPath.FullPath.ToUpper().StartsWith(excludedPath.FullPath.ToUpper()) OrElse
                                                                                                                      excludedPath.FilePathValidator = FilePathValidator.Contains AndAlso acquiredFile.LocalPath.FullPath.ToUpper().Contains(excludedPath.FullPath.ToUpper())) Then
          Continue For
        End If
        FileService.DeleteFile(acquiredFile.LocalPath.FullPath)
      Catch ex As Exception
      End Try
    Next
  End Sub

  Public Sub SetInventorProjectFile(inventorApplication As Object)

    If inventorApplication IsNot Nothing Then
      ' This check sits outside the Try, so its exception reaches the caller unwrapped.
      If Not VaultService.Connection.WebServiceManager.DocumentService.GetEnforceWorkingFolder() OrElse Not VaultService.Connection.WebServiceManager.DocumentService.GetEnforceInventorProjectFile() Then
        Throw New Exception($"Job requires both settings enabled: 'Enforce Workingfolder' and 'Enforce Inventor Project'.")
      End If

      Try
        Dim lRemoteProjectFileLocation As String = VaultService.Connection.WebServiceManager.DocumentService.GetInventorProjectFileLocation
        Dim acquisitionResults As FileAcquisitionResult
        ' The project file is downloaded into the work folder only when its local copy is missing.
        ' It is then registered with Inventor and activated.
        If Not System.IO.File.Exists(lRemoteProjectFileLocation.ToWorkFolderFullName) Then
          Dim lVaultProjectAcwFile As Autodesk.Connectivity.WebServices.File = VaultService.Connection.WebServiceManager.DocumentService _
            .FindLatestFilesByPaths(New String() {lRemoteProjectFileLocation}).FirstOrDefault()

          Dim settings As AcquireFilesSettings = New AcquireFilesSettings(VaultService.Connection, True)
          settings.LocalPath = VaultService.WorkFolder.ToFolderPathAbsolute()
          settings.AddFileToAcquire(lVaultProjectAcwFile.ToFileIteration(), AcquireFilesSettings.AcquisitionOption.Download)
          acquisitionResults = VaultService.Connection.FileManager.AcquireFiles(settings).FileResults.FirstOrDefault()
        End If

        inventorApplication.DesignProjectManager.DesignProjects.AddExisting(lRemoteProjectFileLocation.ToWorkFolderFullName()).Activate()


      Catch ex As Exception
        ' Any failure while locating, downloading or activating is rethrown with its message
        ' passed through ToErrorDescription.
        Throw New Exception($"Job was not able to activate Inventor project file: {ex.Message.ToErrorDescription()}")
      End Try

    End If

  End Sub

End Class
End Namespace
