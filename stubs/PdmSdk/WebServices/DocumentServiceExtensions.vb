' Stand-in for the PDM system's server/web services: the document service extensions (categories, lifecycles, revisions and properties of files and folders).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>
	''' Applies category, lifecycle, revision and property changes to files, folders and links of
	''' the store, each call running in one Store.Write over the store data d, with its parallel
	''' argument arrays paired by index. A file change makes a new version per master id through
	''' NewFileVersion and sets the new fields on that version. A folder change instead sets the
	''' fields on the folder that FolderById returns, with no new version. The four lifecycle
	''' methods set Locked from the new lifecycle's Released flag. Only UpdateFileLifeCycleStates
	''' goes through UpdateFileLifecycleStateEvents.Run, so its handlers can refuse the change
	''' before the write runs.
	''' </summary>
	Public Class DocumentServiceExtensions
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>Raised by UpdateFileLifeCycleStates for every change of file states.</summary>
		Public Shared ReadOnly Property UpdateFileLifecycleStateEvents As New WebServiceCommandEvents(Of UpdateFileLifeCycleStateCommandEventArgs)

#Region "Files"

		''' <summary>
		''' Moves files to other states of their lifecycles: a new version each. Raises UpdateFileLifecycleStateEvents
		''' (GetRestrictions, Pre, Post); a restriction stops the whole change with a WebServiceException.
		''' </summary>
		Public Function UpdateFileLifeCycleStates(fileMasterIds As Long(), toStateIds As Long(), comment As String) As File()
			Dim args = New UpdateFileLifeCycleStateCommandEventArgs With {.FileMasterIds = fileMasterIds, .ToStateIds = toStateIds, .Comment = comment}
			Return UpdateFileLifecycleStateEvents.Run(Me, args, Function() Store.Write(Function(d) fileMasterIds.Select(Function(masterId, i)
																															  Dim state = d.TargetState(d.LatestFile(masterId).File.FileLfCyc, toStateIds(i))
																															  Return NewFileState(d, masterId, state.LfCycDefId, state.Id, comment)
																														  End Function).ToArray()))
		End Function

		''' <summary>Gives files another lifecycle (definition id 0: none) in the given states: a new version each.</summary>
		Public Function UpdateFileLifeCycleDefinitions(fileMasterIds As Long(), lifeCycleDefinitionIds As Long(), lifeCycleStateIds As Long(), comment As String) As File()
			Return Store.Write(Function(d) fileMasterIds.Select(Function(masterId, i) NewFileState(d, masterId, lifeCycleDefinitionIds(i), lifeCycleStateIds(i), comment)).ToArray())
		End Function

		Private Function NewFileState(d As StoreData, masterId As Long, definitionId As Long, stateId As Long, comment As String) As File
			Dim file = d.NewFileVersion(masterId, comment, UserId).File
			file.FileLfCyc = d.LfCycOf(definitionId, stateId)
			file.Locked = file.FileLfCyc.Released
			Return file
		End Function

		Public Function UpdateFileCategories(fileMasterIds As Long(), categoryIds As Long(), comment As String) As File()
			Return Store.Write(Function(d) fileMasterIds.Select(Function(masterId, i)
																	   Dim category = d.CategoryById(categoryIds(i))
																	   Dim file = d.NewFileVersion(masterId, comment, UserId).File
																	   file.Cat = d.CatInfoOf(category)
																	   ' The file takes the category's lifecycle (in its first state) and revision scheme.
																	   file.FileLfCyc = d.LfCycOf(category.LfCycDefId, 0)
																	   file.FileRev = New FileRev With {.RevId = d.NewId(), .Label = d.FirstRevisionLabel(category.RevDefId), .RevDefId = category.RevDefId}
																	   Return file
																   End Function).ToArray())
		End Function

		''' <summary>Gives the files of these versions another revision scheme and revision label (scheme id 0: none): a new version each.</summary>
		Public Function UpdateRevisionDefinitionAndNumbers(fileIds As Long(), revisionDefinitionIds As Long(), revisions As String(), comment As String) As File()
			Return Store.Write(Function(d) fileIds.Select(Function(fileId, i)
																	   Dim file = d.NewFileVersion(d.FileVersion(fileId).File.MasterId, comment, UserId).File
																	   file.FileRev = New FileRev With {.RevId = d.NewId(), .RevDefId = revisionDefinitionIds(i), .Label = revisions(i)}
																	   Return file
																   End Function).ToArray())
		End Function

#End Region

#Region "Folders"

		Public Function AddFolderWithCategory(folderName As String, parentFolderId As Long, isLibrary As Boolean, categoryId As Long) As Folder
			Return Store.Write(Function(d) d.AddFolder(folderName, parentFolderId, isLibrary, categoryId, UserId))
		End Function

		Public Function UpdateFolderCategories(folderIds As Long(), categoryIds As Long()) As Folder()
			Return Store.Write(Function(d) folderIds.Select(Function(id, i)
																   Dim folder = d.FolderById(id)
																   folder.Cat = d.CatInfoOf(d.CategoryById(categoryIds(i)))
																   Return folder
															   End Function).ToArray())
		End Function

		Public Function UpdateFolderLifeCycleDefinitions(folderIds As Long(), lifeCycleDefinitionIds As Long(), lifeCycleStateIds As Long(), comment As String) As Folder()
			Return Store.Write(Function(d) folderIds.Select(Function(id, i)
																   Dim folder = d.FolderById(id)
																   folder.LfCyc = d.LfCycOf(lifeCycleDefinitionIds(i), lifeCycleStateIds(i))
																   folder.Locked = folder.LfCyc.Released
																   Return folder
															   End Function).ToArray())
		End Function

		Public Function UpdateFolderLifeCycleStates(folderIds As Long(), toStateIds As Long(), comment As String) As Folder()
			Return Store.Write(Function(d) folderIds.Select(Function(id, i)
																   Dim folder = d.FolderById(id)
																   Dim state = d.TargetState(folder.LfCyc, toStateIds(i))
																   folder.LfCyc = d.LfCycOf(state.LfCycDefId, state.Id)
																   folder.Locked = folder.LfCyc.Released
																   Return folder
															   End Function).ToArray())
		End Function

		Public Sub UpdateFolderProperties(folderIds As Long(), properties As PropInstParamArray())
			Store.Write(Sub(d)
							For i = 0 To folderIds.Length - 1
								d.FolderById(folderIds(i))
								d.WriteProperties("FLDR", folderIds(i), properties(i).Items)
							Next
						End Sub)
		End Sub

		Public Function UpdateFolderPropertyDefinitions(folderIds As Long(), addedPropDefIds As Long(), removedPropDefIds As Long()) As Folder()
			Return Store.Write(Function(d) folderIds.Select(Function(id)
																   Dim folder = d.FolderById(id)
																   For Each propDefId In If(addedPropDefIds, {})
																	   If d.StoredValue(id, propDefId) Is Nothing Then d.SetStoredValue(id, propDefId, d.PropertyDefinition(propDefId).Def.DfltVal)
																   Next
																   d.PropertyValues.RemoveAll(Function(v) v.EntityId = id AndAlso If(removedPropDefIds, {}).Contains(v.PropDefId))
																   Return folder
															   End Function).ToArray())
		End Function

#End Region

		Public Sub UpdateLinkProperties(linkIds As Long(), properties As PropInstParamArray())
			Store.Write(Sub(d)
							For i = 0 To linkIds.Length - 1
								Dim linkId = linkIds(i)
								If Not d.Links.Any(Function(l) l.Id = linkId) Then Throw New WebServiceException($"No link with id {linkId}")
								d.WriteProperties("LINK", linkId, properties(i).Items)
							Next
						End Sub)
		End Sub

	End Class

End Namespace
