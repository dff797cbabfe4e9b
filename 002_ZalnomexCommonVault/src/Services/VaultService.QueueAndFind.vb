' Queues job-processor jobs for Vault entities and runs paged property searches whose results
' become framework entities. QueueJobs builds one parameter list for each entity and each active
' job model whose conditions pass, then submits it through the job service. That list merges
' entity ids, parent ids, model parameters, a GUID, the queue date and inherited parent
' parameters. FindObjects turns a SearchConditionList into web-service search conditions and pages
' through the search call chosen by entity class. FindEntities wraps those raw results as
' framework entities and drops hidden or obsolete ones, while FindFilesByExtension and the GetAll
' helpers only build a condition list and pass it to these two.
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports FileIteration = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration
Imports Folder = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder
Imports ItemRevision = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision

Namespace Services
    Partial Public Class VaultService

#Region "Job"
        ''' <summary>
        ''' queue a collection of job for a collection of file/item/eco/customentity
        ''' </summary>
        ''' <param name="entities">collection of file/item/eco/customentity</param>
        ''' <param name="jobs">collection of job</param>
        ''' <param name="parentJobParameters"></param>
        ''' <param name="queuedByName">queue by name</param>
        ''' <param name="parentItemId">parent item id, if the entity type is item</param>
        ''' <param name="parentFileId">parent file id, if the entity type is file</param>
        ''' <param name="parentChangeOrderId"></param>
        ''' <param name="parentCustomObjectId">parent custom object id, if the entity type is child custom object</param>
        ''' <returns></returns>
        Public Function QueueJobs(entities As IEnumerable(Of IEntity), jobs As IEnumerable(Of Models.JobBase), parentJobParameters As Dictionary(Of String, String), Optional parentItemId As Long = -1, Optional parentFileId As Long = -1, Optional parentChangeOrderId As Long = -1, Optional parentCustomObjectId As Long = -1, Optional queuedByName As String = Nothing) As List(Of Autodesk.Connectivity.WebServices.Job)
            ' Collects each job returned by AddJob in queue order; an empty list is returned when
            ' entities or jobs are empty or no active job passes its conditions.
            Dim queued = New List(Of Autodesk.Connectivity.WebServices.Job)
            For Each entity In entities
                For Each jobModel In jobs
                    If jobModel.IsActive Then
                        ' The entity is wrapped in a one-element array so the check runs against
                        ' this entity alone; since every entity meets every model, an entity
                        ' listed twice in the input is queued twice.
                        Dim passValidateList = ValidateConditions(entity.ToSingleArray(), jobModel.ConditionLists)
                        ' ValidateConditions gives one result for the entity, True only when all
                        ' its condition lists pass, so at most one job is queued per job model.
                        For Each condition In passValidateList.Where(Function(x) x.Value)
                            Dim jobParams As List(Of JobParam) = New List(Of JobParam)
                            ' EntityId holds the iteration id, which for a file is a specific
                            ' version; the same value is repeated as FileVersionId only when the
                            ' entity class is FILE.
                            jobParams.Add(New JobParam With {.Name = "EntityId", .Val = entity.EntityIterationId.ToString()})
                            jobParams.Add(New JobParam With {.Name = "EntityClassId", .Val = entity.EntityClass.ServerId})
                            Select Case entity.EntityClass.ServerId
                                Case "FILE"
                                    jobParams.Add(New JobParam With {.Name = "FileVersionId", .Val = entity.EntityIterationId.ToString()})
                            End Select

                            ' A parent id is added only when the caller passed something other
                            ' than the -1 default and the parent parameters lack that key; the
                            ' empty branch lets an inherited key win, and a Nothing dictionary
                            ' makes the test fall through to the Else branch. The Long is
                            ' converted implicitly to text, so 4711 becomes "4711".
                            If parentItemId <> -1 Then
                                If parentJobParameters?.Any(Function(x) x.Key = "ParentItemId") Then
                                Else
                                    jobParams.Add(New JobParam With {.Name = "ParentItemId", .Val = parentItemId})
                                End If
                            End If
                            If parentFileId <> -1 Then
                                If parentJobParameters?.Any(Function(x) x.Key = "ParentFileId") Then
                                Else
                                    jobParams.Add(New JobParam With {.Name = "ParentFileId", .Val = parentFileId})
                                End If
                            End If
                            If parentChangeOrderId <> -1 Then
                                If parentJobParameters?.Any(Function(x) x.Key = "ParentChangeOrderId") Then
                                Else
                                    jobParams.Add(New JobParam With {.Name = "ParentChangeOrderId", .Val = parentChangeOrderId})
                                End If
                            End If
                            If parentCustomObjectId <> -1 Then
                                If parentJobParameters?.Any(Function(x) x.Key = "ParentCustomObjectId") Then
                                Else
                                    jobParams.Add(New JobParam With {.Name = "ParentCustomObjectId", .Val = parentCustomObjectId})
                                End If
                            End If

                            ' Only a value that is exactly "%EntityId%" is replaced by the
                            ' entity's iteration id; any other text, including text that merely
                            ' contains the placeholder, is passed as written.
                            For Each jobParameter In jobModel.Parameters
                                Select Case jobParameter.Value
                                    Case "%EntityId%"
                                        jobParams.Add(New JobParam() With {.Name = jobParameter.Name, .Val = entity.EntityIterationId.ToString()})
                                    Case Else
                                        jobParams.Add(New JobParam() With {.Name = jobParameter.Name, .Val = jobParameter.Value})
                                End Select
                            Next

                            ' add these info, to let the job processor counting the time that user add the jobs.
                            jobParams.Add(New Autodesk.Connectivity.WebServices.JobParam With {.Name = "GUID", .Val = System.Guid.NewGuid().ToString()})
                            ' ToShortDateString uses the current culture's short pattern with no
                            ' time part, so the text format depends on the machine that queues the
                            ' job.
                            jobParams.Add(New Autodesk.Connectivity.WebServices.JobParam With {.Name = "QueuedDate", .Val = Date.Now.ToShortDateString()})
                            ' Parent parameters come last and only fill names not yet present, so
                            ' everything set above takes precedence: a parent "GUID" or "EntityId"
                            ' is dropped, while a parent key unknown to this job is passed
                            ' through.
                            If parentJobParameters IsNot Nothing AndAlso parentJobParameters.Any() Then
                                For Each p In parentJobParameters
                                    If Not jobParams.Any(Function(x) x.Name = p.Key) AndAlso p.Key <> "JobProcessorKey" Then ' dont add Jobprocessor Key to ensure that this job runs under the same jobprocessor
                                        jobParams.Add(New JobParam With {
                                        .Name = p.Key,
                                        .Val = p.Value
                                    })
                                    End If
                                Next
                            End If

                            ' add the client informations ...
                            If queuedByName IsNot Nothing Then
                                ' The name check also sees parameters inherited from the parent
                                ' job, so an inherited QueuedByUserName wins over queuedByName.
                                If Not jobParams.Any(Function(x) x.Name = "QueuedByUserName") Then
                                    jobParams.Add(New Autodesk.Connectivity.WebServices.JobParam With {.Name = "QueuedByUserName", .Val = queuedByName})
                                End If
                            End If

                            Dim description = jobModel.Description
                            ' The entity name is appended unless the description already ends with
                            ' it: "Create PDF" for "Part1.ipt" becomes "Create PDF Part1.ipt", and
                            ' a Nothing description becomes " Part1.ipt" with a leading space
                            ' because Nothing interpolates as empty text.
                            If description Is Nothing OrElse Not description.EndsWith(entity.EntityName) Then
                                description = $"{description} {entity.EntityName}"
                            End If

                            ' AddJob is called once per entity and active job whose condition lists
                            ' all pass. A failure throws and stops the loop, and the jobs already
                            ' added stay queued.
                            Dim addedJob = Connection.WebServiceManager.JobService.AddJob(jobModel.Name, $"{description}", jobParams.ToArray(), jobModel.Priority)
                            queued.Add(addedJob)

                        Next
                    End If
                Next
            Next
            Return queued
        End Function
#End Region

#Region "Find"
        ''' <summary>
        ''' find entity(files, item, change order, custom entity) by searchConditionList
        ''' </summary>
        ''' <param name="searchCondition"></param>
        ''' <param name="pageResult">return only one page result</param>
        ''' <returns></returns>
        Function FindObjects(searchCondition As SearchConditionList, Optional pageResult As Boolean = False, Optional ByRef bookMark As String = Nothing, Optional ByRef status As SrchStatus = Nothing) As IEnumerable(Of Object)

            ' Define search conditions
            Dim cnds As New List(Of SrchCond)
            For Each con In searchCondition.SearchConditions
                ' Each condition's property name is matched against the property definitions held
                ' for the entity class, by system name or display name, and the first match is
                ' taken.
                Dim cnd = Me(searchCondition.EntityClassId).FirstOrDefault(Function(x) x.SysName = con.PropertyName OrElse x.DispName = con.PropertyName)
                ' Assigning Nothing to a Long yields 0, so a property name with no matching
                ' definition gives a condition with PropDefId 0 instead of failing here.
                Dim cndId As Long = Nothing
                If cnd IsNot Nothing Then cndId = cnd.Id
                Dim newCondition As New SrchCond With {
                    .PropDefId = CLng(cndId),
                    .PropTyp = con.PropertyType,
                    .SrchOper = con.SearchOperator,
                    .SrchRule = con.SearchRule,
                    .SrchTxt = con.SearchText
                }

                cnds.Add(newCondition)
            Next

            Dim rootFolderId As Long
            ' A non-empty root path is resolved to its folder id, and First throws if the service
            ' returns no folder, so the search never runs. Without a path the id stays 0 and is
            ' still passed as a one-element folder array to the FILE and FLDR searches.
            If Not String.IsNullOrEmpty(searchCondition.RootFolder) Then
                rootFolderId = Connection.WebServiceManager.DocumentService.FindFoldersByPaths({searchCondition.RootFolder}).First.Id
            Else
                rootFolderId = Nothing
            End If

            Dim results = New List(Of Object)
            ' Paging relies on the service updating bookMark and status ByRef: the first call runs
            ' with status Nothing, and later calls continue from the bookmark until the collected
            ' count reaches TotalHits. With 250 hits and pages of 100, the service is called three
            ' times, holding 100, 200 and then 250 results.
            While status Is Nothing OrElse results.Count < status.TotalHits
                Dim objs() As Object = Nothing   ' Max 100 objects are returned per page
                Select Case searchCondition.EntityClassId
                    Case "FILE"
                        objs = Connection.WebServiceManager.DocumentService.FindFilesBySearchConditions(cnds.ToArray(), Nothing, {rootFolderId}, searchCondition.RecurceFolders, True, bookMark, status)
                    Case "ITEM"
                        ' Items, change orders and custom entities take no folder argument, so
                        ' RootFolder and RecurceFolders have no effect for ITEM, CO and CUSTENT.
                        objs = Connection.WebServiceManager.ItemService.FindItemRevisionsBySearchConditions(cnds.ToArray(), Nothing, True, bookMark, status)
                    Case "FLDR"
                        objs = Connection.WebServiceManager.DocumentService.FindFoldersBySearchConditions(cnds.ToArray(), Nothing, {rootFolderId}, searchCondition.RecurceFolders, bookMark, status)
                    Case "CO"
                        objs = Connection.WebServiceManager.ChangeOrderService.FindChangeOrdersBySearchConditions(cnds.ToArray(), Nothing, bookMark, status)
                    Case "CUSTENT"
                        objs = Connection.WebServiceManager.CustomEntityService.FindCustomEntitiesBySearchConditions(cnds.ToArray(), Nothing, bookMark, status)
                End Select

                ' A Nothing page, whether from the service or from an EntityClassId not listed
                ' above, ends the loop with whatever was collected so far; an unlisted class
                ' therefore returns an empty array.
                If objs Is Nothing Then Exit While
                results.AddRange(objs)
                ' With pageResult only the first page is kept; the updated bookMark and status
                ' reach the caller ByRef so the next page can be fetched by another call.
                If pageResult Then Exit While
            End While

            Return results.ToArray()
        End Function

        ''' <summary>
        ''' Find all files that has extension is fileExtension
        ''' </summary>
        ''' <param name="fileExtension">without * or *.</param>
        ''' <returns></returns>
        Function FindFilesByExtension(fileExtension As String, Optional pageResult As Boolean = False, Optional ByRef bookMark As String = Nothing, Optional ByRef status As SrchStatus = Nothing) As IEnumerable(Of Object)
            ' Builds a single-condition search from the Vault root "$/" on the File Extension
            ' property with the CONTAINS operator code. It returns the raw web-service File
            ' objects from FindObjects rather than framework entities, and forwards bookMark and
            ' status ByRef so paging state reaches the caller.
            Dim searchCondition As New SearchConditionList("FindFilesByExtension", "FILE", "FILE") With {.RootFolder = "$/"}
            searchCondition.SearchConditions.Add(New SearchCondition() With {.PropertyName = "File Extension", .SearchText = fileExtension, .SearchOperator = SearchConditionValidator.CONTAINS.Code, .SearchRule = 0, .PropertyType = 0})
            Return FindObjects(searchCondition, pageResult, bookMark, status)
        End Function

        ''' <summary>
        ''' find entities by search condition list, this function would filter the result based on searchCondition
        ''' </summary>
        ''' <param name="searchCondition"></param>
        ''' <returns></returns>
        Public Function FindEntities(searchCondition As SearchConditionList, Optional pageResult As Boolean = False, Optional ByRef bookMark As String = Nothing, Optional ByRef status As SrchStatus = Nothing) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            Dim results As New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            ' Filtering happens after the search, so with pageResult a page can yield fewer
            ' entities than the service returned.
            Dim objs = FindObjects(searchCondition, pageResult, bookMark, status)
            For Each obj In objs
                Select Case searchCondition.EntityClassId
                    Case "FILE"
                        ' DirectCast relies on FindObjects having chosen its search call from the
                        ' same EntityClassId, so each raw object has the type matching this case.
                        Dim wsFile = DirectCast(obj, Autodesk.Connectivity.WebServices.File)
                        If Not searchCondition.IncludeHidden AndAlso wsFile.Hidden Then
                            Continue For
                        End If
                        ' FileLfCyc?.Obsolete is Nothing when the file has no lifecycle, and
                        ' comparing Nothing to True does not give True, so files without a
                        ' lifecycle are kept; the item, folder and custom-entity checks below
                        ' behave the same way.
                        If Not searchCondition.IncludeObsolete Then
                            ' LifeCycle
                            If wsFile.FileLfCyc?.Obsolete = True Then Continue For
                        End If
                        Dim fileIter = New FileIteration(Me.Connection, wsFile)
                        results.Add(fileIter)
                    Case "ITEM"
                        ' Item revisions come back from the search as web-service Item objects,
                        ' and each is wrapped as an ItemRevision.
                        Dim wsItem = DirectCast(obj, Autodesk.Connectivity.WebServices.Item)
                        If Not searchCondition.IncludeObsolete Then
                            ' LifeCycle
                            If wsItem.LfCyc?.Obsolete = True Then Continue For
                        End If

                        Dim itemRev = New ItemRevision(Me.Connection, wsItem)
                        results.Add(itemRev)
                    Case "FLDR"
                        Dim wsFolder = DirectCast(obj, Autodesk.Connectivity.WebServices.Folder)
                        If Not searchCondition.IncludeObsolete Then
                            ' LifeCycle
                            If wsFolder.LfCyc?.Obsolete = True Then Continue For
                        End If
                        Dim f = New Folder(Me.Connection, wsFolder)
                        results.Add(f)
                    Case "CO"
                        ' Change orders are converted without any hidden or obsolete filtering.
                        Dim co = DirectCast(obj, Autodesk.Connectivity.WebServices.ChangeOrder)
                        Dim c = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder(Me.Connection, co)
                        results.Add(c)
                    Case "CUSTENT"
                        Dim customEntity = DirectCast(obj, CustEnt)
                        If Not searchCondition.IncludeObsolete Then
                            ' LifeCycle
                            If customEntity.LfCyc?.Obsolete = True Then Continue For
                        End If
                        results.Add(New CustomObject(Me.Connection, customEntity))
                End Select
            Next

            Return results.ToArray()
        End Function
#End Region

#Region "get objects"
        ''' <summary>
        ''' get all files that not hidden
        ''' </summary>
        ''' <param name="rootFolder">$/</param>
        ''' <returns></returns>
        Public Function GetAllFiles(Optional rootFolder As String = Nothing, Optional includeHidden As Boolean = False, Optional includeSubFolderas As Boolean = True) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)
            ' Without a root folder, the search covers the whole vault from the connection's root
            ' folder, including subfolders unless includeSubFolderas is False.
            If rootFolder Is Nothing Then
                rootFolder = Connection.FolderManager.RootFolder.FullName
            End If
            Dim searchCondition = New SearchConditionList("all files", "FILE", "FILE") With {
                .RootFolder = rootFolder,
                .IncludeHidden = includeHidden,
                .RecurceFolders = includeSubFolderas
            }
            ' The single condition is a not-empty test built from the ClientFileName definition's
            ' display name; hidden files are kept only when includeHidden is True.
            searchCondition.SearchConditions.Add(New SearchCondition("ClientFileName".ToPropertyDefinition().DispName) With {
                .PropertyType = 0,
                .SearchOperator = SearchConditionValidator.IS_NOT_EMPTY.Code,
                .SearchRule = 0
            })
            ' FindEntities is called without pageResult, so every page is fetched before the
            ' entities are converted to file iterations.
            Return FindEntities(searchCondition).ToFileIterations()
        End Function

        ''' <summary>
        ''' get all items
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllItems() As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision)
            ' No root folder is set because the item search takes none; the not-empty test on
            ' Number is the only condition, and all pages are fetched.
            Dim searchCondition = New SearchConditionList("all items", "ITEM", "ITEM")
            searchCondition.SearchConditions.Add(New SearchCondition("Number".ToPropertyDefinition().DispName) With {
                .PropertyType = 0,
                .SearchOperator = SearchConditionValidator.IS_NOT_EMPTY.Code,
                .SearchRule = 0
            })
            Return FindEntities(searchCondition).ToItemRevisions()
        End Function

        ''' <summary>
        ''' Searches like GetAllFiles but replaces the file-name test with one File Extension
        ''' condition for each listed CAD extension.
        ''' </summary>
        Public Function GetAllAutodeskCadFiles(Optional rootFolder As String = Nothing, Optional includeHidden As Boolean = False, Optional includeSubFolderas As Boolean = True) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)
            If rootFolder Is Nothing Then
                rootFolder = Connection.FolderManager.RootFolder.FullName
            End If
            Dim searchCondition = New SearchConditionList("all files", "FILE", "FILE") With {
                .RootFolder = rootFolder,
                .IncludeHidden = includeHidden,
                .RecurceFolders = includeSubFolderas
            }
            Dim cadExtensions = {"dwg", "idw", "ipt", "iam", "ipn"}
            For Each ext In cadExtensions
                ' Each extension condition uses SearchRule 1 while the other helpers here use 0,
                ' and the server's handling of that rule decides how the five conditions combine.
                searchCondition.SearchConditions.Add(New SearchCondition(ext) With {
                    .PropertyType = 0,
                    .SearchOperator = SearchConditionValidator.CONTAINS.Code,
                    .PropertyName = "File Extension",
                    .SearchText = ext,
                    .SearchRule = 1
                })
            Next

            ' The casts run inside a deferred Select, so each DirectCast happens only when the
            ' caller enumerates the result, unlike the conversion helpers used by GetAllFiles and
            ' GetAllItems.
            Return FindEntities(searchCondition).Select(Function(x) DirectCast(x, FileIteration))
        End Function

#End Region
    End Class

End Namespace
