' Stand-in for the PDM system's client SDK: the file manager (add, check in, undo check-out, acquire files).
Imports System.IO
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports ACW = Autodesk.Connectivity.WebServices

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

	''' <summary>
	''' Files of the vault, through the document and file store services of the connection: uploads local
	''' files as new files or new versions, and writes vault files to local paths.
	''' </summary>
	Public Class FileManager

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		Private ReadOnly Property DocumentService As ACW.DocumentService
			Get
				Return _connection.WebServiceManager.DocumentService
			End Get
		End Property

#Region "Reading"

		''' <summary>The file versions of the ids, by id.</summary>
		Public Function GetFilesByIterationIds(fileIterationIds As IEnumerable(Of Long)) As Dictionary(Of Long, FileIteration)
			Dim ids = fileIterationIds.Distinct().ToArray()
			If Not ids.Any() Then Return New Dictionary(Of Long, FileIteration)
			Return DocumentService.GetFilesByIds(ids).ToDictionary(Function(f) f.Id, Function(f) New FileIteration(_connection, f))
		End Function

		''' <summary>The latest versions of the files the version ids belong to, by the given id.</summary>
		Public Function GetLatestFilesByIterationIds(ids As IEnumerable(Of Long)) As Dictionary(Of Long, FileIteration)
			Dim distinctIds = ids.Distinct().ToArray()
			If Not distinctIds.Any() Then Return New Dictionary(Of Long, FileIteration)
			Dim latest = DocumentService.GetLatestFilesByIds(distinctIds)
			Return distinctIds.Select(Function(id, i) (id, latest(i))).ToDictionary(Function(p) p.id, Function(p) New FileIteration(_connection, p.Item2))
		End Function

		''' <summary>
		''' The associations around file versions as the settings gather them: children (dependencies, and
		''' attachments when asked) and parents, each recursively when asked; the related versions are the
		''' latest (release-biased when asked), the ones recorded (Actual) or the latest of the recorded revision.
		''' </summary>
		Public Function GetFileAssociationLites(fileIterationIds As IEnumerable(Of Long), settings As FileRelationshipGatheringSettings) As IEnumerable(Of ACW.FileAssocLite)
			Dim ids = fileIterationIds.Distinct().ToArray()
			Dim childTypes = ACW.FileAssociationTypeEnum.None
			If settings.IncludeChildren Then childTypes = childTypes Or ACW.FileAssociationTypeEnum.Dependency
			If settings.IncludeAttachments Then childTypes = childTypes Or ACW.FileAssociationTypeEnum.Attachment
			Dim parentTypes = If(settings.IncludeParents OrElse settings.IncludeRelatedDocumentation, ACW.FileAssociationTypeEnum.Dependency, ACW.FileAssociationTypeEnum.None)
			If Not ids.Any() OrElse (childTypes = ACW.FileAssociationTypeEnum.None AndAlso parentTypes = ACW.FileAssociationTypeEnum.None) Then Return New ACW.FileAssocLite() {}

			Dim latest = settings.VersionGatheringOption = VersionGatheringOption.Latest OrElse settings.VersionGatheringOption = VersionGatheringOption.Default
			Dim lites = DocumentService.GetFileAssociationLitesByIds(ids, If(latest, ACW.FileAssocAlg.LatestTip, ACW.FileAssocAlg.None),
				parentTypes, settings.IncludeParents AndAlso settings.RecurseParents, childTypes, settings.RecurseChildren,
				settings.IncludeLibraryContents, settings.IncludeRelatedDocumentation, settings.IncludeHiddenEntities)

			Dim byRevision = settings.VersionGatheringOption = VersionGatheringOption.Revision
			If byRevision OrElse (latest AndAlso settings.ReleaseBiased) Then
				Dim related = lites.SelectMany(Function(a) {a.ParFileId, a.CldFileId}).Except(ids).Distinct().ToArray()
				Dim chosen = ChooseVersions(related, byRevision, settings.ReleaseBiased)
				For Each lite In lites
					If chosen.ContainsKey(lite.ParFileId) Then lite.ParFileId = chosen(lite.ParFileId)
					If chosen.ContainsKey(lite.CldFileId) Then lite.CldFileId = chosen(lite.CldFileId)
				Next
			End If
			Return lites
		End Function

		''' <summary>For each version id: the latest version (of the same revision when byRevision), released first when releaseBiased.</summary>
		Private Function ChooseVersions(fileIds As Long(), byRevision As Boolean, releaseBiased As Boolean) As Dictionary(Of Long, Long)
			Dim result As New Dictionary(Of Long, Long)
			If Not fileIds.Any() Then Return result
			Dim histories = DocumentService.GetFilesByHistoryType(fileIds, 0)
			For i = 0 To fileIds.Length - 1
				Dim id = fileIds(i)
				Dim versions = histories(i).Files
				Dim asked = versions.First(Function(v) v.Id = id)
				Dim candidates = If(byRevision, versions.Where(Function(v) v.FileRev?.RevId = asked.FileRev?.RevId).ToArray(), versions)
				Dim chosen = If(releaseBiased, candidates.LastOrDefault(Function(v) v.FileLfCyc IsNot Nothing AndAlso v.FileLfCyc.Released), Nothing)
				result(id) = If(chosen, candidates.Last()).Id
			Next
			Return result
		End Function

#End Region

#Region "Changing"

		''' <summary>Adds a local file to a vault folder as a new file (version 1).</summary>
		Public Function AddFile(parentFolder As Folder, comment As String, associations As ACW.FileAssocParam(), bom As Object,
								fileClassification As ACW.FileClassification, hidden As Boolean, filePath As FilePathAbsolute) As FileIteration
			_connection.RequireWritable()
			Dim ticket = Upload(filePath)
			Dim added = DocumentService.AddUploadedFile(parentFolder.Id, Path.GetFileName(filePath.FullPath), comment, IO.File.GetLastWriteTime(filePath.FullPath),
				associations, bom, fileClassification, hidden, ticket)
			Return New FileIteration(_connection, added)
		End Function

		''' <summary>
		''' Checks in a file the user has checked out: a new version with the local file's content (the previous
		''' content when no path is given).
		''' </summary>
		Public Function CheckinFile(file As FileIteration, comment As String, keepCheckedOut As Boolean, associations As ACW.FileAssocParam(), bom As Object,
									copyBom As Boolean, newFileName As String, fileClassification As ACW.FileClassification, hidden As Boolean,
									filePath As FilePathAbsolute) As FileIteration
			_connection.RequireWritable()
			Dim ticket As ACW.ByteArray = Nothing
			Dim lastWrite = DateTime.Now
			If filePath IsNot Nothing Then
				ticket = Upload(filePath)
				lastWrite = IO.File.GetLastWriteTime(filePath.FullPath)
			End If
			Dim checkedIn = DocumentService.CheckinUploadedFile(file.EntityMasterId, comment, keepCheckedOut, lastWrite, associations, bom, copyBom,
				newFileName, fileClassification, hidden, ticket)
			Return New FileIteration(_connection, checkedIn)
		End Function

		''' <summary>Undoes the user's check-out; with a local path, the vault content is written there again.</summary>
		Public Function UndoCheckoutFile(file As FileIteration, localPath As FilePathAbsolute) As FileIteration
			_connection.RequireWritable()
			Dim ticket As ACW.ByteArray = Nothing
			Dim undone = DocumentService.UndoCheckoutFile(file.EntityMasterId, ticket)
			If localPath IsNot Nothing Then WriteLocal(ticket, undone, localPath.FullPath, False)
			Return New FileIteration(_connection, undone)
		End Function

		Private Function Upload(filePath As FilePathAbsolute) As ACW.ByteArray
			If Not IO.File.Exists(filePath.FullPath) Then Throw New FileNotFoundException($"No local file {filePath.FullPath}", filePath.FullPath)
			Return _connection.WebServiceManager.FilestoreService.UploadFile(IO.File.ReadAllBytes(filePath.FullPath))
		End Function

#End Region

#Region "Acquiring"

		''' <summary>
		''' Fetches the files of the settings: each file added, the latest files in and below each folder added,
		''' and the files related to them as gathered (see GetFileAssociationLites). Each goes to the local path
		''' given with it, else below LocalPath (keeping the folder structure under the first entity's folder),
		''' else to its place in the working folder. Checkout checks the file out first. A local file that exists
		''' is kept with NoOverwrite, replaced when older with OverwriteAllOlderLocalWorkingFilesWithLatestVersion and
		''' always with ForceOverwriteAll; a file not checked out is written read-only, a file checked out is left writable.
		''' </summary>
		Public Function AcquireFiles(settings As AcquireFilesSettings) As AcquireFilesResults
			If settings.Entries.Any(Function(e) e.Option.GetValueOrDefault(settings.DefaultAcquisitionOption) = AcquireFilesSettings.AcquisitionOption.Checkout) Then
				_connection.RequireWritable()
			End If
			Dim wanted As New List(Of (File As ACW.File, [Option] As AcquireFilesSettings.AcquisitionOption, LocalPath As String))
			Dim anchor As String = Nothing

			For Each entry In settings.Entries
				Dim acquisition = entry.Option.GetValueOrDefault(settings.DefaultAcquisitionOption)
				If TypeOf entry.Entity Is FileIteration Then
					Dim file As ACW.File = DirectCast(entry.Entity, FileIteration)
					If anchor Is Nothing Then anchor = DocumentService.GetFolderById(file.FolderId).FullName
					wanted.Add((file, acquisition, entry.LocalPath?.FullPath))
				ElseIf TypeOf entry.Entity Is Folder Then
					Dim folder As ACW.Folder = DirectCast(entry.Entity, Folder)
					If anchor Is Nothing Then anchor = folder.FullName
					Dim includeHidden = settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeHiddenEntities
					For Each folderId In {folder.Id}.Concat(DocumentService.GetFoldersByParentId(folder.Id, True).Select(Function(f) f.Id))
						For Each file In DocumentService.GetLatestFilesByFolderId(folderId, includeHidden)
							wanted.Add((file, acquisition, Nothing))
						Next
					Next
				Else
					Throw New NotSupportedException($"Only files and folders can be acquired, not {entry.Entity.EntityClass.ServerId}")
				End If
			Next

			Dim rootIds = wanted.Select(Function(w) w.File.Id).ToArray()
			Dim lites = GetFileAssociationLites(rootIds, settings.OptionsRelationshipGathering.FileRelationshipSettings)
			Dim relatedIds = lites.SelectMany(Function(a) {a.ParFileId, a.CldFileId}).Except(rootIds).Distinct().ToArray()
			If relatedIds.Any() Then
				For Each file In DocumentService.GetFilesByIds(relatedIds)
					wanted.Add((file, settings.DefaultAcquisitionOption, Nothing))
				Next
			End If

			Dim results As New List(Of FileAcquisitionResult)
			Dim done As New HashSet(Of Long)
			For Each item In wanted
				If item.Option = AcquireFilesSettings.AcquisitionOption.None OrElse Not done.Add(item.File.Id) Then Continue For
				Dim localPath = If(item.LocalPath, LocalPathOf(settings, item.File, anchor))
				Dim ticket As ACW.ByteArray = Nothing
				Dim held = item.File
				If item.Option = AcquireFilesSettings.AcquisitionOption.Checkout Then
					held = DocumentService.CheckoutFile(item.File.Id, ACW.CheckoutFileOptions.Master, Environment.MachineName, localPath, "", ticket)
				Else
					ticket = DocumentService.GetDownloadTicketsByFileIds({item.File.Id}).First()
				End If
				If MustWrite(settings.OptionsResolution.OverwriteOption, localPath, held) Then
					WriteLocal(ticket, held, localPath, held.CheckedOut)
				ElseIf held.CheckedOut Then
					IO.File.SetAttributes(localPath, IO.File.GetAttributes(localPath) And Not FileAttributes.ReadOnly)
				End If
				results.Add(New FileAcquisitionResult(New FileIteration(_connection, item.File), New FileIteration(_connection, held), New FilePathAbsolute(localPath)))
			Next
			Return New AcquireFilesResults(results)
		End Function

		''' <summary>Below LocalPath (keeping the structure under the anchor folder), or the file's place in the working folder.</summary>
		Private Function LocalPathOf(settings As AcquireFilesSettings, file As ACW.File, anchor As String) As String
			If settings.LocalPath Is Nothing Then
				If Not settings.UseWorkingFolder Then Throw New InvalidOperationException("No local path to acquire to")
				Return _connection.WorkingFoldersManager.GetPathOfFileInWorkingFolder(New FileIteration(_connection, file)).FullPath
			End If
			Dim folder = DocumentService.GetFolderById(file.FolderId).FullName
			Dim relative = ""
			If anchor IsNot Nothing AndAlso (folder & "/").StartsWith(anchor & "/", StringComparison.OrdinalIgnoreCase) Then
				relative = folder.Substring(anchor.Length).Trim("/"c).Replace("/"c, Path.DirectorySeparatorChar)
			End If
			Return Path.Combine(settings.LocalPath.FullPath, relative, file.Name)
		End Function

		Private Shared Function MustWrite(overwrite As AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions, localPath As String, file As ACW.File) As Boolean
			If Not IO.File.Exists(localPath) Then Return True
			Select Case overwrite
				Case AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
					Return True
				Case AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.OverwriteAllOlderLocalWorkingFilesWithLatestVersion
					Return IO.File.GetLastWriteTime(localPath) < file.ModDate
				Case Else
					Return False
			End Select
		End Function

		''' <summary>Writes the content a ticket names to a local file, read-only unless the file is checked out.</summary>
		Private Sub WriteLocal(ticket As ACW.ByteArray, file As ACW.File, localPath As String, writable As Boolean)
			Dim bytes = _connection.WebServiceManager.FilestoreService.DownloadFile(ticket)
			Directory.CreateDirectory(Path.GetDirectoryName(localPath))
			If IO.File.Exists(localPath) Then IO.File.SetAttributes(localPath, FileAttributes.Normal)
			IO.File.WriteAllBytes(localPath, bytes)
			If file.ModDate > DateTime.MinValue Then IO.File.SetLastWriteTime(localPath, file.ModDate)
			If Not writable Then IO.File.SetAttributes(localPath, FileAttributes.ReadOnly)
		End Sub

#End Region

	End Class

End Namespace
