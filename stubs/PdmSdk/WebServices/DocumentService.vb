' Stand-in for the PDM system's server/web services: the document service (folders, files, versions, links, file associations).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class DocumentService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

#Region "Folders"

		Public Function GetFolderRoot() As Folder
			Return Store.Read(Function(d) d.Folders.First(Function(f) f.ParId = -1))
		End Function

		Public Function GetFolderById(folderId As Long) As Folder
			Return Store.Read(Function(d) d.FolderById(folderId))
		End Function

		Public Function GetFoldersByIds(folderIds As Long()) As Folder()
			Return Store.Read(Function(d) folderIds.Select(Function(id) d.FolderById(id)).ToArray())
		End Function

		Public Function GetFolderByPath(path As String) As Folder
			Return Store.Read(Function(d)
								  Dim folder = d.FolderByPath(path)
								  If folder Is Nothing Then Throw New WebServiceException($"No folder {path}")
								  Return folder
							  End Function)
		End Function

		''' <summary>The folders of the paths, a folder with Id -1 (and no name) where a path names no folder.</summary>
		Public Function FindFoldersByPaths(paths As String()) As Folder()
			Return Store.Read(Function(d) paths.Select(Function(p) If(d.FolderByPath(p), New Folder With {.Id = -1})).ToArray())
		End Function

		Public Function GetFoldersByParentId(parentFolderId As Long, recurse As Boolean) As Folder()
			Return Store.Read(Function(d)
								  If recurse Then Return d.FolderTree(parentFolderId).Skip(1).ToArray()
								  d.FolderById(parentFolderId)
								  Return d.Folders.Where(Function(f) f.ParId = parentFolderId).OrderBy(Function(f) f.Name).ToArray()
							  End Function)
		End Function

		Public Function GetFoldersByParentIds(parentFolderIds As Long(), recurse As Boolean) As FolderArray()
			Return parentFolderIds.Select(Function(id) New FolderArray With {.Folders = GetFoldersByParentId(id, recurse)}).ToArray()
		End Function

		Public Function GetFoldersByFileMasterId(fileMasterId As Long) As Folder()
			Return Store.Read(Function(d) {d.FolderById(d.LatestFile(fileMasterId).File.FolderId)})
		End Function

		Public Function AddFolder(folderName As String, parentFolderId As Long, isLibrary As Boolean) As Folder
			Return Store.Write(Function(d) d.AddFolder(folderName, parentFolderId, isLibrary, 0, UserId))
		End Function

		''' <summary>Deletes a folder with its sub-folders, their files and links.</summary>
		Public Sub DeleteFolderHierarchy(folderId As Long)
			Store.Write(Sub(d)
							Dim tree = d.FolderTree(folderId).ToArray()
							If tree.First().ParId = -1 Then Throw New WebServiceException("The root folder cannot be deleted")
							Dim ids = tree.Select(Function(f) f.Id).ToList()
							For Each masterId In d.LatestFiles().Where(Function(f) ids.Contains(f.File.FolderId)).Select(Function(f) f.File.MasterId).ToArray()
								d.DeleteFile(masterId)
							Next
							d.Links.RemoveAll(Function(l) ids.Contains(l.ParentId) OrElse ids.Contains(l.ToEntId))
							d.PropertyValues.RemoveAll(Function(v) ids.Contains(v.EntityId))
							d.Folders.RemoveAll(Function(f) ids.Contains(f.Id))
						End Sub)
		End Sub

		Public Function FindFoldersBySearchConditions(conditions As SrchCond(), sortConditions As Object(), folderIds As Long(), recurseFolders As Boolean, ByRef bookmark As String, ByRef searchStatus As SrchStatus) As Folder()
			' sortConditions is ignored here and no sort is applied, whereas the real service
			' orders the folders by the sort conditions given.
			Dim hits = Store.Read(Function(d)
									  Dim scope = ScopeFolders(d, folderIds, recurseFolders)
									  Return d.Folders.Where(Function(f) scope.Contains(f.Id) AndAlso Not folderIds.Contains(f.Id) AndAlso d.Meets("FLDR", f.Id, conditions)).ToList()
								  End Function)
			Return StoreData.Page(hits, bookmark, searchStatus)
		End Function

		''' <summary>The ids of the folders a search looks in; no folder (or id 0) means every folder.</summary>
		Private Shared Function ScopeFolders(d As StoreData, folderIds As Long(), recurse As Boolean) As HashSet(Of Long)
			Dim roots = If(folderIds, {}).Where(Function(id) id > 0).ToArray()
			If Not roots.Any() Then Return New HashSet(Of Long)(d.Folders.Select(Function(f) f.Id))
			If Not recurse Then Return New HashSet(Of Long)(roots.Concat(d.Folders.Where(Function(f) roots.Contains(f.ParId)).Select(Function(f) f.Id)))
			Return New HashSet(Of Long)(roots.SelectMany(Function(id) d.FolderTree(id).Select(Function(f) f.Id)))
		End Function

#End Region

#Region "Files"

		Public Function GetFileById(fileId As Long) As File
			Return Store.Read(Function(d) d.FileVersion(fileId).File)
		End Function

		Public Function GetFilesByIds(fileIds As Long()) As File()
			Return Store.Read(Function(d) fileIds.Select(Function(id) d.FileVersion(id).File).ToArray())
		End Function

		Public Function GetLatestFileByMasterId(fileMasterId As Long) As File
			Return Store.Read(Function(d) d.LatestFile(fileMasterId).File)
		End Function

		Public Function GetLatestFilesByMasterIds(fileMasterIds As Long()) As File()
			Return Store.Read(Function(d) fileMasterIds.Select(Function(id) d.LatestFile(id).File).ToArray())
		End Function

		''' <summary>The latest versions of the files the version ids belong to.</summary>
		Public Function GetLatestFilesByIds(fileIds As Long()) As File()
			Return Store.Read(Function(d) fileIds.Select(Function(id) d.LatestFile(d.FileVersion(id).File.MasterId).File).ToArray())
		End Function

		Public Function GetLatestFileIdsByIds(fileIds As Long()) As Long()
			Return GetLatestFilesByIds(fileIds).Select(Function(f) f.Id).ToArray()
		End Function

		''' <summary>The files at the paths; a path that names no file gives a file with Id -1.</summary>
		Public Function FindLatestFilesByPaths(filePaths As String()) As File()
			Return Store.Read(Function(d) filePaths.Select(Function(p) If(d.LatestFileByPath(p)?.File, New File With {.Id = -1, .MasterId = -1})).ToArray())
		End Function

		Public Function GetLatestFilesByFolderId(folderId As Long, includeHidden As Boolean) As File()
			Return Store.Read(Function(d)
								  d.FolderById(folderId)
								  Return d.LatestFilesInFolder(folderId).Select(Function(f) f.File).Where(Function(f) includeHidden OrElse Not f.Hidden).ToArray()
							  End Function)
		End Function

		Public Function GetLatestFilesByFolderIds(folderIds As Long(), includeHidden As Boolean) As FileArray()
			Return folderIds.Select(Function(id) New FileArray With {.Files = GetLatestFilesByFolderId(id, includeHidden)}).ToArray()
		End Function

		''' <summary>All versions of the files, oldest first, one array per file id.</summary>
		Public Function GetFilesByHistoryType(fileIds As Long(), historyType As Integer) As FileArray()
			' historyType is ignored: every version of each file comes back whatever history type
			' is asked for, whereas the real service returns only the versions that history type
			' selects.
			Return Store.Read(Function(d) fileIds.Select(Function(id) New FileArray With {.Files = d.FileVersions(d.FileVersion(id).File.MasterId).Select(Function(f) f.File).ToArray()}).ToArray())
		End Function

		Public Function FindFilesBySearchConditions(conditions As SrchCond(), sortConditions As Object(), folderIds As Long(), recurseFolders As Boolean, latestOnly As Boolean, ByRef bookmark As String, ByRef searchStatus As SrchStatus) As File()
			' sortConditions is ignored and hits are always ordered by file name, unlike the real
			' service, which orders them by the sort conditions passed.
			Dim hits = Store.Read(Function(d)
									  Dim scope = ScopeFolders(d, folderIds, recurseFolders)
									  Dim candidates = If(latestOnly, d.LatestFiles(), d.Files.AsEnumerable())
									  Return candidates.Where(Function(f) scope.Contains(f.File.FolderId) AndAlso d.Meets("FILE", f.File.Id, conditions)).Select(Function(f) f.File).OrderBy(Function(f) f.Name).ToList()
								  End Function)
			Return StoreData.Page(hits, bookmark, searchStatus)
		End Function

		''' <summary>Adds a new file to a folder with the content the upload ticket names (see FilestoreService.UploadFile).</summary>
		Public Function AddUploadedFile(folderId As Long, fileName As String, comment As String, lastWrite As DateTime, associations As FileAssocParam(), bom As Object, fileClassification As FileClassification, hidden As Boolean, uploadTicket As ByteArray) As File
			Dim contentId = VaultStore.ContentIdOf(uploadTicket?.Bytes)
			Return Store.Write(Function(d)
								   Dim record = d.AddFile(folderId, fileName, comment, lastWrite, fileClassification, hidden, contentId, UserId)
								   SetAssociations(d, record, associations)
								   Return record.File
							   End Function)
		End Function

		''' <summary>Checks a file out to the user; downloadTicket names its content.</summary>
		Public Function CheckoutFile(fileId As Long, options As CheckoutFileOptions, machine As String, localPath As String, comment As String, ByRef downloadTicket As ByteArray) As File
			' options, machine, localPath and comment are ignored, and only the checked-out flag
			' and user are set, unlike the real service, which also records the machine and local
			' path of the checkout.
			Dim result = Store.Write(Function(d)
										 Dim latest = d.LatestFile(d.FileVersion(fileId).File.MasterId)
										 If latest.File.CheckedOut AndAlso latest.File.CkOutUserId <> UserId Then
											 Throw New WebServiceException($"{latest.File.Name} is checked out by {d.UserName(latest.File.CkOutUserId)}")
										 End If
										 latest.File.CheckedOut = True
										 latest.File.CkOutUserId = UserId
										 Return latest
									 End Function)
			downloadTicket = VaultStore.Ticket(result.ContentId)
			Return result.File
		End Function

		Public Function UndoCheckoutFile(fileMasterId As Long, ByRef downloadTicket As ByteArray) As File
			Dim result = Store.Write(Function(d)
										 Dim latest = d.RequireCheckedOutBy(fileMasterId, UserId)
										 latest.File.CheckedOut = False
										 latest.File.CkOutUserId = 0
										 Return latest
									 End Function)
			downloadTicket = VaultStore.Ticket(result.ContentId)
			Return result.File
		End Function

		''' <summary>
		''' Checks in a file the user has checked out: a new version with the uploaded content (the previous content
		''' when no ticket is given) and exactly the associations given (none when Nothing).
		''' </summary>
		Public Function CheckinUploadedFile(fileMasterId As Long, comment As String, keepCheckedOut As Boolean, lastWrite As DateTime, associations As FileAssocParam(), bom As Object, copyBom As Boolean, newFileName As String, fileClassification As FileClassification, hidden As Boolean, uploadTicket As ByteArray) As File
			Dim contentId As Long? = If(uploadTicket?.Bytes Is Nothing, CType(Nothing, Long?), VaultStore.ContentIdOf(uploadTicket.Bytes))
			' bom and copyBom are never used, so no bill of materials is stored with the new
			' version, unlike the real service, which keeps the BOM it is given.
			Return Store.Write(Function(d)
								   d.RequireCheckedOutBy(fileMasterId, UserId)
								   Dim record = d.NewFileVersion(fileMasterId, comment, UserId)
								   Dim file = record.File
								   If Not String.IsNullOrWhiteSpace(newFileName) AndAlso newFileName <> file.Name Then
									   If d.LatestFilesInFolder(file.FolderId).Any(Function(f) f.File.MasterId <> fileMasterId AndAlso String.Equals(f.File.Name, newFileName, StringComparison.OrdinalIgnoreCase)) Then
										   Throw New WebServiceException($"A file '{newFileName}' exists in {d.FolderById(file.FolderId).FullName}")
									   End If
									   file.Name = newFileName
								   End If
								   file.ModDate = lastWrite
								   file.FileClass = fileClassification
								   file.Hidden = hidden
								   If contentId.HasValue Then d.SetContent(record, contentId.Value)
								   SetAssociations(d, record, associations)
								   If keepCheckedOut Then
									   file.CheckedOut = True
									   file.CkOutUserId = UserId
								   End If
								   Return file
							   End Function)
		End Function

		Private Sub SetAssociations(d As StoreData, record As FileRecord, associations As FileAssocParam())
			record.Assocs = If(associations, {}).Select(Function(a)
															  d.FileVersion(a.CldFileId)
															  Return New FileAssocLite With {.Id = d.NewId(), .ParFileId = record.File.Id, .CldFileId = a.CldFileId, .Typ = a.Typ,
																  .RefId = a.RefId, .Source = a.Source, .ExpectedVaultPath = a.ExpectedVaultPath}
														  End Function).ToList()
		End Sub

		Public Sub MoveFile(fileMasterId As Long, sourceFolderId As Long, destinationFolderId As Long)
			Store.Write(Sub(d)
							Dim latest = d.LatestFile(fileMasterId)
							If latest.File.FolderId <> sourceFolderId Then Throw New WebServiceException($"{latest.File.Name} is not in {d.FolderById(sourceFolderId).FullName}")
							Dim target = d.FolderById(destinationFolderId)
							If d.LatestFilesInFolder(target.Id).Any(Function(f) String.Equals(f.File.Name, latest.File.Name, StringComparison.OrdinalIgnoreCase)) Then
								Throw New WebServiceException($"A file '{latest.File.Name}' exists in {target.FullName}")
							End If
							For Each version In d.FileVersions(fileMasterId)
								version.File.FolderId = target.Id
							Next
						End Sub)
		End Sub

		Public Sub DeleteFileFromFolderUnconditional(fileMasterId As Long, folderId As Long)
			DeleteFilesFromFolderUnconditional({fileMasterId}, folderId)
		End Sub

		Public Sub DeleteFilesFromFolderUnconditional(fileMasterIds As Long(), folderId As Long)
			Store.Write(Sub(d)
							For Each masterId In fileMasterIds
								Dim latest = d.LatestFile(masterId)
								If latest.File.FolderId <> folderId Then Throw New WebServiceException($"{latest.File.Name} is not in {d.FolderById(folderId).FullName}")
								d.DeleteFile(masterId)
							Next
						End Sub)
		End Sub

		Public Function GetDownloadTicketsByFileIds(fileIds As Long()) As ByteArray()
			Return Store.Read(Function(d) fileIds.Select(Function(id) d.FileVersion(id).ContentId).ToArray()).Select(Function(c) VaultStore.Ticket(c)).ToArray()
		End Function

		''' <summary>Writes property values of checked-out files (they go into the version checked in next).</summary>
		Public Sub UpdateFileProperties(fileMasterIds As Long(), properties As PropInstParamArray())
			Store.Write(Sub(d)
							For i = 0 To fileMasterIds.Length - 1
								Dim latest = d.RequireCheckedOutBy(fileMasterIds(i), UserId)
								d.WriteProperties("FILE", latest.File.Id, properties(i).Items)
							Next
						End Sub)
		End Sub

		''' <summary>Adds or removes user properties of files: a new version each, carrying the change.</summary>
		Public Function UpdateFilePropertyDefinitions(fileMasterIds As Long(), addedPropDefIds As Long(), removedPropDefIds As Long(), comment As String) As File()
			Return Store.Write(Function(d) fileMasterIds.Select(Function(masterId)
																	   Dim record = d.NewFileVersion(masterId, comment, UserId)
																	   For Each id In If(addedPropDefIds, {})
																		   If d.StoredValue(record.File.Id, id) Is Nothing Then d.SetStoredValue(record.File.Id, id, d.PropertyDefinition(id).Def.DfltVal)
																	   Next
																	   d.PropertyValues.RemoveAll(Function(v) v.EntityId = record.File.Id AndAlso If(removedPropDefIds, {}).Contains(v.PropDefId))
																	   Return record.File
																   End Function).ToArray())
		End Function

		''' <summary>The mapped properties a file's content should carry: the vault values of the properties mapped to it.</summary>
		Public Function GetComponentProperties(fileId As Long, ctntSrcIds As Long()) As CompProp()
			Return Store.Read(Function(d)
								  Dim record = d.FileVersion(fileId)
								  Dim result As New List(Of CompProp)
								  For Each definition In d.PropertyDefinitions
									  For Each mapping In definition.Mappings.Where(Function(m) m.EntClassId = "FILE" AndAlso m.CtntSrcPropDefArray IsNot Nothing)
										  For Each contentProperty In mapping.CtntSrcPropDefArray.Where(Function(c) c.MapDirection <> AllowedMappingDirection.Read)
											  result.Add(New CompProp With {.PropDefId = definition.Def.Id, .EntClassId = "FILE", .Moniker = contentProperty.Moniker,
												  .CreateNew = contentProperty.CanCreateNew, .Val = d.PropertyValue("FILE", record.File.Id, definition.Def)})
										  Next
									  Next
								  Next
								  Return result.ToArray()
							  End Function)
		End Function

		''' <summary>Numbers a file from a numbering scheme; fieldInputs fill its free-text and list fields in order.</summary>
		Public Function GenerateFileNumber(numSchemeId As Long, fieldInputs As String()) As String
			Return Store.Write(Function(d) d.GenerateNumber(numSchemeId, fieldInputs))
		End Function

		Public Function GetEnforceWorkingFolder() As Boolean
			Return Store.Read(Function(d) d.Settings.EnforceWorkingFolder)
		End Function

		Public Function GetRequiredWorkingFolderLocation() As String
			Return Store.Read(Function(d) d.Settings.WorkingFolder)
		End Function

		Public Function GetEnforceInventorProjectFile() As Boolean
			Return Store.Read(Function(d) d.Settings.EnforceInventorProjectFile)
		End Function

		Public Function GetInventorProjectFileLocation() As String
			Return Store.Read(Function(d) d.Settings.InventorProjectFile)
		End Function

		Public Function GetBlockExplorerDesignFileCheckin() As Boolean
			Return Store.Read(Function(d) d.Settings.BlockExplorerDesignFileCheckin)
		End Function

		''' <summary>The administrator's settings of the working folder and the Inventor project file (set by hosts).</summary>
		Public Sub SetEnforceWorkingFolder(enforce As Boolean)
			Store.Write(Sub(d) d.Settings.EnforceWorkingFolder = enforce)
		End Sub

		Public Sub SetRequiredWorkingFolderLocation(location As String)
			Store.Write(Sub(d) d.Settings.WorkingFolder = location)
		End Sub

		Public Sub SetEnforceInventorProjectFile(enforce As Boolean)
			Store.Write(Sub(d) d.Settings.EnforceInventorProjectFile = enforce)
		End Sub

		Public Sub SetInventorProjectFileLocation(location As String)
			Store.Write(Sub(d) d.Settings.InventorProjectFile = location)
		End Sub

#End Region

#Region "Associations"

		Public Function GetFileAssociationLitesByIds(fileIds As Long(), algorithm As FileAssocAlg, parentAssociationType As FileAssociationTypeEnum, parentRecurse As Boolean,
													 childAssociationType As FileAssociationTypeEnum, childRecurse As Boolean, includeLibraryContents As Boolean,
													 includeRelatedDocuments As Boolean, includeHidden As Boolean) As FileAssocLite()
			' includeLibraryContents and includeRelatedDocuments are ignored, and any algorithm
			' other than None is treated alike, whereas the real service uses these arguments to
			' take in or leave out library files and related documents.
			Return Store.Read(Function(d) d.Associations(fileIds, algorithm <> FileAssocAlg.None, parentAssociationType, parentRecurse, childAssociationType, childRecurse, includeHidden, False).ToArray())
		End Function

		''' <summary>The associations around the latest versions of files; FileAssocs is Nothing for a file without any.</summary>
		Public Function GetLatestFileAssociationsByMasterIds(fileMasterIds As Long(), parentAssociationType As FileAssociationTypeEnum, parentRecurse As Boolean,
															 childAssociationType As FileAssociationTypeEnum, childRecurse As Boolean, includeLibraryContents As Boolean,
															 includeRelatedDocuments As Boolean, releaseBiased As Boolean) As FileAssocArray()
			' includeLibraryContents and includeRelatedDocuments are ignored here too, and hidden
			' files are always included, unlike the real service, which applies these options.
			Return Store.Read(Function(d) fileMasterIds.Select(Function(masterId)
																	   Dim lites = d.Associations({d.LatestFile(masterId).File.Id}, True, parentAssociationType, parentRecurse, childAssociationType, childRecurse, True, releaseBiased)
																	   Return New FileAssocArray With {.FileAssocs = If(lites.Any(), lites.Select(Function(a) New FileAssoc With {
																		   .Id = a.Id, .ParFile = d.FileVersion(a.ParFileId).File, .CldFile = d.FileVersion(a.CldFileId).File, .Typ = a.Typ,
																		   .RefId = a.RefId, .Source = a.Source, .ExpectedVaultPath = a.ExpectedVaultPath}).ToArray(), Nothing)}
																   End Function).ToArray())
		End Function

		Public Sub AddDesignVisualizationFileAttachment(fileId As Long, attachment As FileAssocParam)
			AddAttachment(fileId, attachment)
		End Sub

		Public Sub AddDesignRepresentationFileAttachment(fileId As Long, attachment As FileAssocParam)
			AddAttachment(fileId, attachment)
		End Sub

		''' <summary>Attaches a file to a file version without a new version (as the server does for derived files).</summary>
		Private Sub AddAttachment(fileId As Long, attachment As FileAssocParam)
			Store.Write(Sub(d)
							Dim parent = d.FileVersion(fileId)
							d.FileVersion(attachment.CldFileId)
							If parent.Assocs.Any(Function(a) a.CldFileId = attachment.CldFileId) Then Return
							parent.Assocs.Add(New FileAssocLite With {.Id = d.NewId(), .ParFileId = parent.File.Id, .CldFileId = attachment.CldFileId, .Typ = AssociationType.Attachment,
								.RefId = attachment.RefId, .Source = attachment.Source, .ExpectedVaultPath = attachment.ExpectedVaultPath})
						End Sub)
		End Sub

		Public Sub RemoveDesignRepresentationFileAttachment(fileId As Long, attachmentFileId As Long)
			Store.Write(Sub(d) d.FileVersion(fileId).Assocs.RemoveAll(Function(a) a.CldFileId = attachmentFileId AndAlso a.Typ = AssociationType.Attachment))
		End Sub

#End Region

#Region "Links"

		''' <summary>Links an entity into a folder, change order or custom object.</summary>
		Public Function AddLink(parentId As Long, toEntityClassId As String, toEntityId As Long, comment As String) As Lnk
			Return Store.Write(Function(d)
								   Dim link = New Lnk With {.Id = d.NewId(), .ParentId = parentId, .ParEntClsId = d.EntityClassOf(parentId), .ToEntId = toEntityId, .ToEntClsId = toEntityClassId}
								   If d.EntityClassOf(toEntityId) Is Nothing Then Throw New WebServiceException($"No entity with id {toEntityId}")
								   d.Links.Add(link)
								   Return d.Named(link)
							   End Function)
		End Function

		Public Function GetLinksByParentIds(parentIds As Long(), toEntityClassIds As String()) As Lnk()
			Return Store.Read(Function(d) d.Links.Where(Function(l) parentIds.Contains(l.ParentId) AndAlso (toEntityClassIds Is Nothing OrElse toEntityClassIds.Contains(l.ToEntClsId))).Select(Function(l) d.Named(l)).ToArray())
		End Function

		Public Function GetLinksByTargetEntityIds(targetEntityIds As Long()) As Lnk()
			Return Store.Read(Function(d) d.Links.Where(Function(l) targetEntityIds.Contains(l.ToEntId)).Select(Function(l) d.Named(l)).ToArray())
		End Function

		Public Sub DeleteLinks(linkIds As Long())
			Store.Write(Sub(d)
							d.Links.RemoveAll(Function(l) linkIds.Contains(l.Id))
							d.PropertyValues.RemoveAll(Function(v) linkIds.Contains(v.EntityId))
						End Sub)
		End Sub

#End Region

	End Class

End Namespace
