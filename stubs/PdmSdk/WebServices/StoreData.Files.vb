' Stand-in for the PDM system's server/web services: how the store makes folders, files, versions and file associations.
Namespace Autodesk.Connectivity.WebServices

	Partial Friend Class StoreData

#Region "Folders"

		Friend Function AddFolder(name As String, parentId As Long, isLibrary As Boolean, categoryId As Long, userId As Long) As Folder
			If String.IsNullOrWhiteSpace(name) OrElse name.IndexOfAny({"/"c, "\"c}) >= 0 Then Throw New WebServiceException($"Invalid folder name '{name}'")
			Dim parent = FolderById(parentId)
			If Folders.Any(Function(f) f.ParId = parentId AndAlso String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)) Then
				Throw New WebServiceException($"A folder '{name}' exists in {parent.FullName}")
			End If
			Dim category = If(categoryId > 0, CategoryById(categoryId), DefaultCategory("FLDR"))
			Dim folder = New Folder With {.Id = NewId(), .Name = name, .FullName = parent.FullName & "/" & name, .ParId = parentId, .IsLib = isLibrary OrElse parent.IsLib,
				.CreateUserName = UserName(userId), .Cat = CatInfoOf(category), .LfCyc = LfCycOf(category.LfCycDefId, 0)}
			Folders.Add(folder)
			Return folder
		End Function

		''' <summary>The folder and all folders below it.</summary>
		Friend Function FolderTree(folderId As Long) As IEnumerable(Of Folder)
			Dim result As New List(Of Folder) From {FolderById(folderId)}
			Dim index = 0
			While index < result.Count
				Dim parentId = result(index).Id
				result.AddRange(Folders.Where(Function(f) f.ParId = parentId).OrderBy(Function(f) f.Name))
				index += 1
			End While
			Return result
		End Function

#End Region

#Region "Files"

		Friend Function LatestFiles() As IEnumerable(Of FileRecord)
			Return Files.GroupBy(Function(f) f.File.MasterId).Select(Function(g) g.OrderBy(Function(f) f.File.VerNum).Last())
		End Function

		Friend Function LatestFilesInFolder(folderId As Long) As IEnumerable(Of FileRecord)
			Return LatestFiles().Where(Function(f) f.File.FolderId = folderId).OrderBy(Function(f) f.File.Name)
		End Function

		Friend Function LatestFileByPath(fullName As String) As FileRecord
			Dim path = If(fullName, "").Replace("\"c, "/"c)
			Dim slash = path.LastIndexOf("/"c)
			If slash < 0 Then Return Nothing
			Dim folder = FolderByPath(path.Substring(0, slash))
			If folder Is Nothing Then Return Nothing
			Dim name = path.Substring(slash + 1)
			Return LatestFilesInFolder(folder.Id).FirstOrDefault(Function(f) String.Equals(f.File.Name, name, StringComparison.OrdinalIgnoreCase))
		End Function

		''' <summary>Adds a new file (version 1) with its content to a folder.</summary>
		Friend Function AddFile(folderId As Long, name As String, comment As String, lastWrite As DateTime, classification As FileClassification, hidden As Boolean, contentId As Long, userId As Long) As FileRecord
			Dim folder = FolderById(folderId)
			If String.IsNullOrWhiteSpace(name) Then Throw New WebServiceException("A file needs a name")
			If LatestFilesInFolder(folderId).Any(Function(f) String.Equals(f.File.Name, name, StringComparison.OrdinalIgnoreCase)) Then
				Throw New WebServiceException($"A file '{name}' exists in {folder.FullName}")
			End If
			Dim category = DefaultCategory("FILE")
			Dim id = NewId()
			Dim lfCyc = LfCycOf(category.LfCycDefId, 0)
			Dim file = New File With {
				.Id = id, .MasterId = NewId(), .Name = name, .FolderId = folderId, .VerNum = 1, .Comm = comment,
				.CreateUserName = UserName(userId), .ModDate = lastWrite,
				.FileClass = classification, .Hidden = hidden, .Cat = CatInfoOf(category), .FileLfCyc = lfCyc, .Locked = lfCyc.Released,
				.FileRev = New FileRev With {.RevId = NewId(), .Label = FirstRevisionLabel(category.RevDefId), .RevDefId = category.RevDefId}}
			Dim record = New FileRecord With {.File = file}
			SetContent(record, contentId)
			Files.Add(record)
			Return record
		End Function

		Friend Sub SetContent(record As FileRecord, contentId As Long)
			Dim content = ContentById(contentId)
			record.ContentId = content.Id
			record.File.FileSize = content.Size
			record.File.Cksum = content.Checksum
		End Sub

		''' <summary>Makes the next version of a file from its latest one: same content, associations and values.</summary>
		Friend Function NewFileVersion(masterId As Long, comment As String, userId As Long) As FileRecord
			Dim previous = LatestFile(masterId)
			Dim record = VaultStore.Copy(previous)
			Dim file = record.File
			file.Id = NewId()
			file.VerNum = previous.File.VerNum + 1
			file.Comm = comment
			file.CreateUserName = UserName(userId)
			file.CheckedOut = False
			file.CkOutUserId = 0
			previous.File.CheckedOut = False
			previous.File.CkOutUserId = 0
			For Each assoc In record.Assocs
				assoc.Id = NewId()
				assoc.ParFileId = file.Id
			Next
			Files.Add(record)
			CopyStoredValues(previous.File.Id, file.Id)
			Return record
		End Function

		Friend Function RequireCheckedOutBy(masterId As Long, userId As Long) As FileRecord
			Dim latest = LatestFile(masterId)
			If Not latest.File.CheckedOut Then Throw New WebServiceException($"{latest.File.Name} is not checked out")
			If latest.File.CkOutUserId <> userId Then Throw New WebServiceException($"{latest.File.Name} is checked out by {UserName(latest.File.CkOutUserId)}")
			Return latest
		End Function

		Friend Sub DeleteFile(masterId As Long)
			Dim ids = FileVersions(masterId).Select(Function(f) f.File.Id).ToList()
			Files.RemoveAll(Function(f) f.File.MasterId = masterId)
			PropertyValues.RemoveAll(Function(v) ids.Contains(v.EntityId))
			Links.RemoveAll(Function(l) ids.Contains(l.ToEntId))
		End Sub

#End Region

#Region "Associations"

		Private Function Follows(typ As AssociationType, wanted As FileAssociationTypeEnum) As Boolean
			Return (CInt(wanted) And CInt(typ)) <> 0
		End Function

		''' <summary>The version an association leads to: the one recorded, or with latest the master's latest (released first when releaseBiased).</summary>
		Private Function Resolve(versionId As Long, latest As Boolean, releaseBiased As Boolean) As FileRecord
			Dim record = Files.FirstOrDefault(Function(f) f.File.Id = versionId)
			If record Is Nothing OrElse Not latest Then Return record
			Dim versions = FileVersions(record.File.MasterId).ToArray()
			If releaseBiased Then
				Dim released = versions.LastOrDefault(Function(f) f.File.FileLfCyc IsNot Nothing AndAlso f.File.FileLfCyc.Released)
				If released IsNot Nothing Then Return released
			End If
			Return versions.Last()
		End Function

		''' <summary>
		''' The associations around some file versions: to their children (of the kinds in childTyp) and from
		''' their parents (kinds in parentTyp), each level further when asked to recurse. With latest, children
		''' and parents are taken at their latest versions.
		''' </summary>
		Friend Function Associations(fileIds As IEnumerable(Of Long), latest As Boolean, parentTyp As FileAssociationTypeEnum, parRecurse As Boolean,
									 childTyp As FileAssociationTypeEnum, childRecurse As Boolean, includeHidden As Boolean, releaseBiased As Boolean) As List(Of FileAssocLite)
			Dim result As New List(Of FileAssocLite)
			Dim seen As New HashSet(Of String)
			Dim add = Sub(parent As FileRecord, child As FileRecord, assoc As FileAssocLite)
						  If Not includeHidden AndAlso (parent.File.Hidden OrElse child.File.Hidden) Then Return
						  If seen.Add($"{parent.File.Id}>{child.File.Id}:{assoc.Typ}") Then
							  result.Add(New FileAssocLite With {.Id = assoc.Id, .ParFileId = parent.File.Id, .CldFileId = child.File.Id, .Typ = assoc.Typ,
								  .RefId = assoc.RefId, .Source = assoc.Source, .ExpectedVaultPath = assoc.ExpectedVaultPath})
						  End If
					  End Sub

			Dim pending As New Queue(Of FileRecord)(fileIds.Select(Function(id) FileVersion(id)))
			Dim visited As New HashSet(Of Long)
			While pending.Count > 0
				Dim parent = pending.Dequeue()
				If Not visited.Add(parent.File.Id) Then Continue While
				For Each assoc In parent.Assocs.Where(Function(a) Follows(a.Typ, childTyp))
					Dim child = Resolve(assoc.CldFileId, latest, releaseBiased)
					If child Is Nothing Then Continue For
					add(parent, child, assoc)
					If childRecurse Then pending.Enqueue(child)
				Next
			End While

			pending = New Queue(Of FileRecord)(fileIds.Select(Function(id) FileVersion(id)))
			visited.Clear()
			While pending.Count > 0
				Dim child = pending.Dequeue()
				If Not visited.Add(child.File.Id) Then Continue While
				Dim candidates = If(latest, LatestFiles(), Files)
				For Each parent In candidates.ToArray()
					For Each assoc In parent.Assocs.Where(Function(a) Follows(a.Typ, parentTyp))
						Dim target = Files.FirstOrDefault(Function(f) f.File.Id = assoc.CldFileId)
						If target Is Nothing Then Continue For
						If If(latest, target.File.MasterId = child.File.MasterId, target.File.Id = child.File.Id) Then
							add(parent, child, assoc)
							If parRecurse Then pending.Enqueue(parent)
						End If
					Next
				Next
			End While
			Return result
		End Function

#End Region

	End Class

End Namespace
