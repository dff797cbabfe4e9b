' Lazily loads the bill of materials below one top item revision: the child item revisions, their
' file links, their attachments, and the latest versions of all of those files. Each result is
' cached in its backing field the first time it is read. BomFiles reads BomFileAssocs and
' BomAttachments, and both of those read BomItems, so one first read of BomFiles can start every
' query in order. Each field is set to an empty sequence before its service calls. If a call
' throws, later reads return that empty sequence and do not retry. Setting a property to Nothing
' makes the next read query again.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Utils

Namespace Models
    Public Class ItemRelations
        ''' <summary>
        ''' Defaults to the shared instance, and every lazy getter goes through its Connection. To
        ''' use another connection, replace it before the first read.
        ''' </summary>
        Public Property VaultService As VaultService = VaultService.Instance
        Public Property TopItem As ItemRevision
        Public Sub New(parentItem As Item)
            TopItem = parentItem.ToItemRevision()
        End Sub

        Public Sub New(parentItem As ItemRevision)
            TopItem = parentItem
        End Sub

        Public Sub New(parentItem As IEntity)
            TopItem = parentItem.ToItemRevision()
        End Sub

        Public Property BomItems As IEnumerable(Of ItemRevision)
            Get
                If _bomItems Is Nothing Then
                    _bomItems = Enumerable.Empty(Of ItemRevision)()
                    ' Asks the item service for the BOM links of the top item's iteration, with
                    ' recursion enabled, so deeper levels are included.
                    Dim bomAssoc As ItemAssoc() = VaultService.Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(TopItem.EntityIterationId.ToSingleArray(), True)
                    ' A Nothing result leaves the cache as the empty sequence, so the item is
                    ' treated as having no children.
                    If bomAssoc IsNot Nothing Then
                        Dim bomList As New List(Of ItemRevision)()
                        ' Turns each child's item master id into that master's latest item, so the
                        ' list holds current revisions rather than the linked iterations.
                        bomList.AddRange(VaultService.Connection.WebServiceManager.ItemService.GetLatestItemsByItemMasterIds(bomAssoc.Select(Function(x) x.CldItemMasterID).ToArray()).ToItemRevisions())
                        _bomItems = bomList.ToArray()
                    End If
                End If
                Return _bomItems
            End Get
            Set(ByVal value As IEnumerable(Of ItemRevision))
                _bomItems = value
            End Set
        End Property

        Private _bomItems As IEnumerable(Of ItemRevision)

        Public Property BomFiles As IEnumerable(Of FileIteration)
            Get
                If _bomFiles Is Nothing Then
                    _bomFiles = Enumerable.Empty(Of FileIteration)()
                    ' Reading either property here can start its own lazy load, and both of those
                    ' read BomItems first.
                    If BomFileAssocs.Any OrElse BomAttachments.Any Then
                        Dim fileAssocIds = BomFileAssocs.ToFileIds()
                        ' Checked again because associations can exist and still yield no file
                        ' ids.
                        If fileAssocIds.Any OrElse BomAttachments.Any Then
                            ' Union drops duplicate ids, so a file that is both linked and
                            ' attached is fetched only once, and only the dictionary's values are
                            ' kept.
                            _bomFiles = VaultService.Connection.FileManager.GetLatestFilesByIterationIds(fileAssocIds.Union(BomAttachments.ToIds).ToArray()).Values.ToArray()
                        End If
                    End If
                End If
                Return _bomFiles
            End Get
            Set(ByVal value As IEnumerable(Of FileIteration))
                _bomFiles = value
            End Set
        End Property

        Private _bomFiles As IEnumerable(Of FileIteration)

        Public Property BomAttachments As IEnumerable(Of FileIteration)
            Get
                If _bomAttachments Is Nothing Then
                    _bomAttachments = Enumerable.Empty(Of FileIteration)()
                    ' Only the children's attachments are collected, not the top item's own.
                    Dim itemIds = BomItems.ToIds()
                    Dim fileIds As IEnumerable(Of Long) = Enumerable.Empty(Of Long)()
                    If itemIds.Any Then
                        fileIds = VaultService.Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(itemIds).ToFileIds()
                    End If
                    If fileIds.Any Then
                        ' Resolves the attachment iteration ids to the latest file versions,
                        ' keeping only the values of the returned dictionary.
                        _bomAttachments = VaultService.Connection.FileManager.GetLatestFilesByIterationIds(fileIds).Values.ToArray()
                    End If
                End If
                Return _bomAttachments
            End Get
            Set(ByVal value As IEnumerable(Of FileIteration))
                _bomAttachments = value
            End Set
        End Property

        Private _bomAttachments As IEnumerable(Of FileIteration)

        Public Property BomFileAssocs As IEnumerable(Of ItemFileAssoc)
            Get
                If _bomFileAssocs Is Nothing Then
                    _bomFileAssocs = Enumerable.Empty(Of ItemFileAssoc)()
                    Dim itemIds = BomItems.ToIds()
                    If itemIds.Any Then
                        ' The link types are combined with Or into one flag set, so every listed
                        ' kind is fetched in a single call.
                        _bomFileAssocs = VaultService.Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(itemIds, ItemFileLnkTypOpt.Primary Or ItemFileLnkTypOpt.PrimarySub Or ItemFileLnkTypOpt.Secondary Or ItemFileLnkTypOpt.SecondarySub Or ItemFileLnkTypOpt.StandardComponent Or ItemFileLnkTypOpt.Tertiary).ToArray()
                    End If
                End If
                Return _bomFileAssocs
            End Get
            Set(ByVal value As IEnumerable(Of ItemFileAssoc))
                _bomFileAssocs = value
            End Set
        End Property

        Private _bomFileAssocs As IEnumerable(Of ItemFileAssoc)
    End Class
End Namespace
