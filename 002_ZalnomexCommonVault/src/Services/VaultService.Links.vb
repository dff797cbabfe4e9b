' Resolves and manages Vault links and builds browser and desktop-client URLs for entities, all
' through the shared Connection's web services and entity managers. GetLinkedToEntities reads
' links that point at an entity and loads each link's parent through the manager for that entity
' class. LinkFilesToFolder and the path overload of LinkFileToFolder first obtain the target
' folder from CreateFolder and then add FILE links under it. GetThinClientLink and
' GetThickClientLink take the URL scheme from the DocumentService endpoint and the host and vault
' name from the Connection. QueueJobs wraps one entity into a single-element sequence and defers
' to the sequence overload.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.JobProcessor.Services
Imports Zalnomex.Common.JobProcessor.Models
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Managers

Imports System.IO
Imports Zalnomex.Common.Utils
Imports System.Text.RegularExpressions
Imports Zalnomex.Common.Vault.Settings
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.Vault.Entities
Imports Connection = Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection
Imports Zalnomex.Common.Vault.Forms
Imports Zalnomex.Common.Comparers
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports Newtonsoft.Json.Linq
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports System.ServiceModel
Imports System.Windows
Imports Zalnomex.Common.Vault.Windows
Imports Zalnomex.Common.Vault.CustomEntities
Imports Parameter = Zalnomex.Common.JobProcessor.Models.Parameter
Imports ModelFileAssociation = Zalnomex.Common.JobProcessor.Models.FileAssociation
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Zalnomex.Common.Vault.Extensions
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports Zalnomex.Common.Vault.Models.ServiceRequests
Imports Zalnomex.Common.Vault.Properties
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.Explorer.Extensibility

Namespace Services
Partial Public Class VaultService

#Region "Links"
    ''' <summary>
    ''' The argument is used as the link target, so the result holds the parents of links that point
    ''' at it. The result is an empty array when no links are found.
    ''' </summary>
    Public Function GetLinkedToEntities(parentEntity As IEntity) As IEnumerable(Of IEntity)
        Dim linkedEntities As New List(Of IEntity)
        Dim foundLinks As Lnk() = Connection.WebServiceManager.DocumentService.GetLinksByTargetEntityIds(ExtensionMethods.ToSingleArray(parentEntity.EntityIterationId))
        If foundLinks IsNot Nothing AndAlso foundLinks.Any Then
            ' Grouping by parent class lets each class be loaded with one batched manager call.
            ' For example, two links with parent class "FILE" and one with "FLDR" give two groups:
            ' one GetFilesByIterationIds call with two ids and one GetFoldersByIds call with one
            ' id.
            Dim groupedLinks = (From link In foundLinks
                                Group link
                                By ParEntClsId = link.ParEntClsId
                                Into Group
                                Select Group).ToList()

            For Each linkClassTypes As IEnumerable(Of Lnk) In groupedLinks
                ' ParentId is read as an iteration id for items and files and as a plain id for
                ' folders, change orders and custom objects, matching the manager method called in
                ' each case below.
                Dim ids() As Long = linkClassTypes.Select(Function(x) x.ParentId).ToArray

                ' Parent classes not listed here add nothing to the result.
                Select Case linkClassTypes.First.ParEntClsId
                    Case "ITEM"
                        linkedEntities.AddRange(Connection.ItemManager.GetItemsByIterationId(ids).Values.ToArray)
                    Case "FILE"
                        linkedEntities.AddRange(Connection.FileManager.GetFilesByIterationIds(ids).Values.ToArray)
                    Case "FLDR"
                        linkedEntities.AddRange(Connection.FolderManager.GetFoldersByIds(ids).Values.ToArray)
                    Case "CO" 'ChangeOrder
                        linkedEntities.AddRange(Connection.ChangeOrderManager.GetChangeOrdersByIds(ids).Values.ToArray)
                    Case "CUSTENT" 'CustomObjects
                        linkedEntities.AddRange(Connection.CustomObjectManager.GetCustomObjectsByIds(ids).Values.ToArray)
                End Select
            Next
        End If

        Return linkedEntities.ToArray
    End Function

    Public Sub LinkFilesToFolder(ents As IEnumerable(Of FileIteration), linkTargetFolderFullName As String, removeOldLinks As Boolean)
        Dim linkFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder = CreateFolder(linkTargetFolderFullName, False)
        ' These are the FILE links that already hang under the folder. The list is read once,
        ' before any links are added or deleted.
        Dim foundLinks As Lnk() = Connection.WebServiceManager.DocumentService.GetLinksByParentIds({linkFolder.Id},
                                                                                                    {"FILE"})
        ' Clearing foundLinks after the delete makes the loop below add a link for every file,
        ' because there are no longer existing links to match against.
        If removeOldLinks Then
            If foundLinks IsNot Nothing AndAlso foundLinks.Any Then
                Connection.WebServiceManager.DocumentService.DeleteLinks(foundLinks.Select(Function(l) l.Id).ToArray)
                foundLinks = Nothing
            End If
        End If
        For Each ent As FileIteration In ents
            ' When old links are kept, a file whose iteration id is already the target of a link
            ' under this folder is skipped, so rerunning the method adds no duplicate for it.
            If foundLinks Is Nothing OrElse Not foundLinks.Any(Function(x) x.ToEntId = ent.EntityIterationId) Then
                Connection.WebServiceManager.DocumentService.AddLink(linkFolder.Id, "FILE", ent.EntityIterationId, Nothing)
            End If
        Next
    End Sub

    Public Function LinkFileToFolder(ent As FileIteration, linkTargetFolderFullName As String) As Lnk
        Dim linkFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder = CreateFolder(linkTargetFolderFullName, False)
        Return LinkFileToFolder(ent, linkFolder)
    End Function

    Public Function LinkFileToFolder(ent As FileIteration, linkTargetFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder) As Lnk
        ' The folder's EntityIterationId is the link parent and the file's iteration id is the
        ' link target. The new link is returned to the caller.
        Return Connection.WebServiceManager.DocumentService.AddLink(linkTargetFolder.EntityIterationId, "FILE", ent.EntityIterationId, Nothing)
    End Function

    Public Function GetThinClientLink(entityToLinkTo As IEntity) As String
        Try
            ' Only the scheme (http or https) is taken from the service URL. The host comes from
            ' Connection.Server.
            Dim openConnectionUri As New Uri(Connection.WebServiceManager.DocumentService.Url)
            Select Case entityToLinkTo.EntityClass.ServerId
                Case "FLDR"
                    'Get Folder PersistableId
                    Dim folderPersistableIds = Connection.PersistableIdManager.GetPersistableIds(ExtensionMethods.ToSingleArray(entityToLinkTo), True)
                    ' The server name appears twice, once as the host and once as a path segment
                    ' after AutodeskTC. The persistable id is trimmed of trailing whitespace
                    ' before it is put in the query.
                    Return String.Format("{0}://{1}/AutodeskTC/{1}/{2}/#/Entity/Entities?folder={3}&start=0",
                                        openConnectionUri.Scheme, Connection.Server, Connection.Vault, folderPersistableIds.Values.First.TrimEnd())

                Case "FILE"
                    ' The persistent id is requested for the latest version, so the link opens the
                    ' newest version and not the iteration passed in. The id is written into the
                    ' URL with an "m" prefix.
                    Dim filePersistantId As String() = Connection.WebServiceManager.KnowledgeVaultService.GetPersistentIds(entityToLinkTo.EntityClass.ServerId, ExtensionMethods.ToSingleArray(entityToLinkTo.EntityIterationId), EntPersistOpt.Latest)
                    Return String.Format("{0}://{1}/AutodeskTC/{1}/{2}/#/Entity/Details?id=m{3}&itemType=File",
                                         openConnectionUri.Scheme, Connection.Server, Connection.Vault, filePersistantId(0))

                Case "ITEM"
                    Dim itemPersistantId As String() = Connection.WebServiceManager.KnowledgeVaultService.GetPersistentIds(entityToLinkTo.EntityClass.ServerId, ExtensionMethods.ToSingleArray(entityToLinkTo.EntityIterationId), EntPersistOpt.Latest)
                    ' Items use the same URL shape as files, but with itemtype=Item.
                    Return String.Format("{0}://{1}/AutodeskTC/{1}/{2}/#/Entity/Details?id=m{3}&itemtype=Item",
                                         openConnectionUri.Scheme, Connection.Server, Connection.Vault, itemPersistantId(0))

                Case Else
                    ' Entity classes other than folder, file and item give an empty string instead
                    ' of a URL.
                    Return String.Empty
            End Select
        Catch ex As Exception
            ' The exception is rethrown unchanged, so callers see the original exception and stack
            ' trace.
            Throw
        End Try
    End Function

    Public Function GetThickClientLink(entityToLinkTo As IEntity) As String
        Dim openConnectionUri As New Uri(Connection.WebServiceManager.DocumentService.Url)
        Select Case entityToLinkTo.EntityClass.ServerId
            Case "FLDR"
                ' The folder's FullName is cast from the entity, so for FLDR the entity must be a
                ' currency Folder.
                Dim folderPath = DirectCast(entityToLinkTo, Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder).FullName
                Call FormatVaultPath(folderPath)
                If Not folderPath.EndsWith("/") Then folderPath &= "/"

                Return String.Format("{0}://{1}/AutodeskDM/Services/EntityDataCommandRequest.aspx?Vault={2}&ObjectId={3}&ObjectType=Folder&Command=Select",
                                        openConnectionUri.Scheme, Connection.Server, Connection.Vault, folderPath)

            Case "FILE"
                ' The file's full Vault path is built by joining its folder's FullName, fetched
                ' from the server by FolderId, with the entity name, using "/" between them.
                Dim filePath = Connection.WebServiceManager.DocumentService.GetFolderById(DirectCast(entityToLinkTo, FileIteration).FolderId).FullName & "/" & entityToLinkTo.EntityName
                Call FormatVaultPath(filePath)

                Return String.Format("{0}://{1}/AutodeskDM/Services/EntityDataCommandRequest.aspx?Vault={2}&ObjectId={3}&ObjectType=File&Command=Select",
                                     openConnectionUri.Scheme, Connection.Server, Connection.Vault, filePath)

            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Encodes a Vault path for the ObjectId query value. For example, "$/Design Files/a.ipt"
    ''' becomes "%24%2fDesign+Files%2fa.ipt". None of the three replacements adds a character that a
    ''' later one changes, so their order does not affect the result.
    ''' </summary>
    Private Sub FormatVaultPath(ByRef vaultPath As String)
        vaultPath = Replace(vaultPath, " ", "+")
        vaultPath = Replace(vaultPath, "$", "%24")
        vaultPath = Replace(vaultPath, "/", "%2f")
    End Sub

    Public Sub DeleteLinksInFolder(folderPath As String)
        ' A missing path gives Nothing from FirstOrDefault. A returned folder with no Name is
        ' treated the same way, and in both cases nothing is deleted.
        Dim folder As Autodesk.Connectivity.WebServices.Folder = Connection.WebServiceManager.DocumentService.FindFoldersByPaths(ExtensionMethods.ToSingleArray(folderPath)).FirstOrDefault
        If folder IsNot Nothing AndAlso folder.Name IsNot Nothing Then
            ' Only FILE links under the folder are removed. Links of other classes stay in place.
            Dim foundLinks As Lnk() = Connection.WebServiceManager.DocumentService.GetLinksByParentIds({folder.Id}, {"FILE"})
            If foundLinks IsNot Nothing AndAlso foundLinks.Any Then
                Connection.WebServiceManager.DocumentService.DeleteLinks(foundLinks.Select(Function(l) l.Id).ToArray)
            End If
        End If
    End Sub
#End Region

#Region "Queue Jobs"
    ''' <summary>
    ''' All optional parent ids, including the -1 defaults, and queuedByName are passed unchanged to
    ''' the overload that takes a sequence of entities.
    ''' </summary>
    Public Function QueueJobs(entity As IEntity, jobs As IEnumerable(Of Models.JobBase), parentJobParameters As Dictionary(Of String, String), Optional parentItemId As Long = -1, Optional parentFileId As Long = -1, Optional parentChangeOrderId As Long = -1, Optional parentCustomObjectId As Long = -1, Optional queuedByName As String = Nothing) As List(Of Autodesk.Connectivity.WebServices.Job)
        Return QueueJobs(ExtensionMethods.ToSingleArray(entity), jobs, parentJobParameters, parentItemId, parentFileId, parentChangeOrderId, parentCustomObjectId, queuedByName)
    End Function
#End Region


End Class
End Namespace
