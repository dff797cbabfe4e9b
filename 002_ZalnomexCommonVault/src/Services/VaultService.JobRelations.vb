' Reads the job queue and groups its jobs by the Vault entity each job targets, and offers
' shortcuts for setting property values on a single Lnk. GetEntityJobRelations sorts every queued
' job into one of five per-type lists of id/job pairs. It then fetches the entities for each list
' in a single batched web-service call. AddJobRelationToList merges those pairs into one
' EntityJobRelation per entity, and the SetPropertyValue overloads wrap one entity into a
' dictionary for the dictionary form of SetPropertyValues.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Zalnomex.Common.Resources.Strings
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports System.Runtime.CompilerServices

Namespace Services
Partial Public Class VaultService
    Implements IVaultService

#Region "Job"

    ''' <summary>
    ''' Builds the result in two passes: it parses job parameters into id/job pairs, then resolves
    ''' ids to entities. The returned list holds one entry per distinct entity iteration id, and
    ''' each entry carries every job that referenced it.
    ''' </summary>
    Public Function GetEntityJobRelations() As List(Of EntityJobRelation)

        Dim fileJobls As New List(Of EntityIdJobRelation)
        Dim itemJobs As New List(Of EntityIdJobRelation)
        Dim folderJobs As New List(Of EntityIdJobRelation)
        Dim customEntityJobs As New List(Of EntityIdJobRelation)
        Dim changeOrderJobs As New List(Of EntityIdJobRelation)

        'Filter jobs with relevant Vault Ids
        Dim allJobs = Connection.WebServiceManager.JobService.GetJobsByDate(100000, New Date(2000, 1, 1))

        ' If the service returns Nothing or an empty array, the loop runs zero times and the
        ' method returns an empty list.
        If allJobs.IsNullOrEmpty Then allJobs = {}

        For Each j In allJobs
            ' Jobs that carry an EntityClassId parameter are classified by it, with both sides
            ' uppercased so the match ignores case. A missing EntityId parameter makes First
            ' throw, and a non-numeric value makes Long.Parse throw.
            If j.ParamArray.Any(Function(k) k.Name.ToString.ToUpper = "EntityClassId".ToUpper) Then
                Dim entityId = Long.Parse(j.ParamArray.First(Function(x) x.Name.ToUpper = "EntityId".ToUpper).Val.ToString)
                Select Case j.ParamArray.First(Function(x) x.Name.ToUpper = "EntityClassId".ToUpper).Val.ToUpper

                    Case "FILE".ToUpper
                        fileJobls.Add(New EntityIdJobRelation(entityId, j))
                    Case "FLDR".ToUpper
                        folderJobs.Add(New EntityIdJobRelation(entityId, j))
                    Case "CUSTENT".ToUpper
                        customEntityJobs.Add(New EntityIdJobRelation(entityId, j))
                    Case "ITEM".ToUpper
                        itemJobs.Add(New EntityIdJobRelation(entityId, j))
                    Case "CO".ToUpper
                        changeOrderJobs.Add(New EntityIdJobRelation(entityId, j))
                    ' Any class value other than the five listed aborts the whole call, so no
                    ' partial result is returned.
                    Case Else
                        Throw New Exception("Unknown EntityClassId")
                End Select

            Else
                'When entityClassId is null - job added from explorer 
                'Additional possible parameters: 
                ' single file - FileVersionIds (static param name - in concatination - (1,2,3...)), FileVersionId
                ' single item - ItemId
                ' change order - ChangeOrderId
                If j.ParamArray.Any(Function(k) k.Name.ToString = "FileVersionIds") Then
                    ' The value is a comma-separated id list. For example, "1, 2,,3" yields 1, 2
                    ' and 3, because RemoveEmptyEntries drops the empty piece and Trim strips the
                    ' spaces.
                    For Each fileVersionId In j.ParamArray.First(Function(x) x.Name = "FileVersionIds").Val.ToString.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                        fileJobls.Add(New EntityIdJobRelation(Long.Parse(fileVersionId.Trim), j))
                    Next
                End If
                ' Each parameter name is tested independently, so one job can add several pairs,
                ' possibly to different lists. Unlike the EntityClassId branch, these name
                ' comparisons are case-sensitive.
                If j.ParamArray.Any(Function(k) k.Name.ToString = "FileVersionId") Then
                    fileJobls.Add(New EntityIdJobRelation(
                                  Long.Parse(j.ParamArray.First(Function(x) x.Name = "FileVersionId").Val.ToString), j))
                End If
                If j.ParamArray.Any(Function(k) k.Name.ToString = "ItemId") Then
                    itemJobs.Add(New EntityIdJobRelation(
                                  Long.Parse(j.ParamArray.First(Function(x) x.Name = "ItemId").Val.ToString), j))
                End If
                If j.ParamArray.Any(Function(k) k.Name.ToString = "ChangeOrderId") Then
                    changeOrderJobs.Add(New EntityIdJobRelation(
                                        Long.Parse(j.ParamArray.First(Function(x) x.Name = "ChangeOrderId").Val.ToString), j))
                End If
                If j.ParamArray.Any(Function(k) k.Name.ToString = "FileId") Then
                    fileJobls.Add(New EntityIdJobRelation(
                               Long.Parse(j.ParamArray.First(Function(x) x.Name = "FileId").Val.ToString), j))
                End If
            End If

        Next

        Dim entitiesInfo As New List(Of IEntity)
        Dim entityJobRelations As New List(Of EntityJobRelation)

        If fileJobls.Any() Then
            ' Distinct keeps each id to one occurrence in the batched request. The pair list
            ' itself keeps duplicates, so every job is still attached to its entity afterwards.
            Dim files = Connection.WebServiceManager.DocumentService.GetFilesByIds(fileJobls.Select(Function(x) x.EntityId).Distinct().ToArray()).ToFileIterations()
            AddJobRelationToList(entityJobRelations, fileJobls, files)
        End If

        If itemJobs.Any() Then
            Dim items = Connection.WebServiceManager.ItemService.GetItemsByIds(itemJobs.Select(Function(x) x.EntityId).Distinct().ToArray()).ToItemRevisions()
            AddJobRelationToList(entityJobRelations, itemJobs, items)
        End If

        If folderJobs.Any() Then
            Dim folders = Connection.WebServiceManager.DocumentService.GetFoldersByIds(folderJobs.Select(Function(x) x.EntityId).Distinct().ToArray()).ToFolders()
            AddJobRelationToList(entityJobRelations, folderJobs, folders)
        End If

        If changeOrderJobs.Any() Then
            Dim changeOrders = Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(changeOrderJobs.Select(Function(x) x.EntityId).Distinct().ToArray()).ToChangeOrders()
            AddJobRelationToList(entityJobRelations, changeOrderJobs, changeOrders)
        End If


        If customEntityJobs.Any() Then
            Dim customObjs = Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(customEntityJobs.Select(Function(x) x.EntityId).Distinct().ToArray()).ToCustomObjects
            AddJobRelationToList(entityJobRelations, customEntityJobs, customObjs)
        End If

        Return entityJobRelations

    End Function

    ''' <summary>
    ''' Finds or creates the relation for each pair. For example, two jobs on iteration 5 produce
    ''' one relation whose Jobs holds two entries. The lookup scans all relations added so far,
    ''' including those from earlier entity types. If a fetched entity with the id is absent from
    ''' entities, First throws.
    ''' </summary>
    Private Sub AddJobRelationToList(ByRef entityJobRelations As List(Of EntityJobRelation), entityJobs As List(Of EntityIdJobRelation), entities As IEnumerable(Of IEntity))
        For Each fJ In entityJobs
            Dim entity = entityJobRelations.FirstOrDefault(Function(x) x.Entity.EntityIterationId = fJ.EntityId)
            If entity Is Nothing Then
                entity = New EntityJobRelation(entities.First(Function(x) x.EntityIterationId = fJ.EntityId))
                entityJobRelations.Add(entity)
            End If
            ' Adds one JobInformation per pair, so a job that appears twice for the same id is
            ' added twice.
            entity.Jobs.Add(New JobInformation(fJ.Job))
        Next
    End Sub


#End Region

    ''' <summary>
    ''' Puts the single entity and its values into a one-entry dictionary and passes it to the batch
    ''' overload.
    ''' </summary>
    Public Sub SetPropertyValue(ByRef ent As Lnk, pVals As Dictionary(Of PropDef, Object))
        Dim entityValues As New Dictionary(Of Lnk, Dictionary(Of PropDef, Object))
        entityValues.Add(ent, pVals)
        SetPropertyValues(entityValues)
    End Sub

    Public Sub SetPropertyValue(ByRef ent As Lnk, pName As String, val As Object)
        ' Resolves the property by the first definition in Me("LINK") whose DispName equals pName
        ' exactly. If none matches, First throws before anything is written.
        Dim propValues As New Dictionary(Of PropDef, Object) From {{Me("LINK").First(Function(x) x.DispName = pName), val}}
        Dim entityValues As New Dictionary(Of Lnk, Dictionary(Of PropDef, Object))
        entityValues.Add(ent, propValues)
        SetPropertyValues(entityValues)
    End Sub

    ''' <summary>
    ''' Behaves the same as the dictionary-taking SetPropertyValue overload: it wraps one entity and
    ''' delegates to the batch call.
    ''' </summary>
    Public Sub SetPropertyValues(ByRef ent As Lnk, propertyValues As Dictionary(Of PropDef, Object))
        Dim entityValues As New Dictionary(Of Lnk, Dictionary(Of PropDef, Object))
        entityValues.Add(ent, propertyValues)
        SetPropertyValues(entityValues)
    End Sub

End Class
End Namespace
