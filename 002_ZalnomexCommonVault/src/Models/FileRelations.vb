' Builds, on demand, the relationship graph around one top Vault file: its dependency tree,
' related parent files outside that tree, attachments of both groups, the design visualizations
' and representations among those attachments, parent files, property values and shell icons. The
' constructors only store the top file and the version gathering option, and every getter does its
' first server query when it is first read. Each result is then cached in a backing field or a
' per-id dictionary and never refreshed, so changing TopFile or VersionGatheringOption afterwards
' leaves earlier results in place. Getters depend on one another in a fixed chain: association
' queries through VaultService give iteration ids, FileManager.GetFilesByIterationIds turns those
' ids into FileIteration objects, and the filtered views are built on top of these. Reading one
' property can therefore trigger several other properties and their server calls.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports System.Windows.Media.Imaging
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports System.Drawing

Namespace Models
Public Class FileRelations
    ''' <summary>
    ''' Every query in this class goes through this service by default, including the indexer
    ''' VaultService("FILE") used in Properties.
    ''' </summary>
    Public Property VaultService As VaultService = VaultService.Instance
    ''' <summary>
    ''' Passed to the association queries, but Parents always uses the Default option instead.
    ''' </summary>
    Public Property VersionGatheringOption As Currency.VersionGatheringOption
    ''' <summary>
    ''' Root of every query. It must be set before any getter is read, and the constructors set it.
    ''' </summary>
    Public Property TopFile As FileIteration

#Region "Categories"
#Region "Dependencies"
#Region "Design Visualizations (*.IDW *.DWG *.IAM)"
#End Region

#Region "Design Representations (*.IPT)"
#End Region
#End Region

#Region "Related"
#Region "Drawings"
#End Region
#End Region
#End Region

#Region "Associations"
    ''' <summary>
    ''' Counts the DependencyAllAssociations entries whose child is this id. Because of the extra
    ''' root entry, the top file always counts at least 1, and a part returned under two parents
    ''' counts 2.
    ''' </summary>
    Default ReadOnly Property DependencyCount(id As Long) As Integer
        Get
            Return DependencyAllAssociations.Where(Function(f) f.CldFileId = id).Count
        End Get
    End Property

    ''' <summary>
    ''' Caches BitmapImage conversions by entity iteration id so each icon is converted only once.
    ''' </summary>
    Private _entityIconById As New Dictionary(Of Long, BitmapImage)
    ReadOnly Property EntityIconById(entityId As Long) As BitmapImage
        Get
            If _entityIconById.ContainsKey(entityId) Then
            Else
                ' Finds the icon by iteration id with a linear scan of the IEntity keys. First
                ' throws if no icon exists for that id, for example an id outside Dependencies,
                ' Related and Attachments, and nothing is cached in that case.
                Dim matches = EntityIcons.Where(Function(x) x.Key.EntityIterationId = entityId)

                Dim match = matches.First

                ' The temporary Bitmap is disposed once ToBitmapImage has returned, so only the
                ' converted image is kept. The source Drawing.Image remains in EntityIcons.
                Using bmp As New Bitmap(match.Value)
                    _entityIconById.Add(entityId, bmp _
                                        .ToBitmapImage)
                End Using
            End If

            Return _entityIconById(entityId)
        End Get
    End Property

    Private Property _entityIcons As Dictionary(Of IEntity, Drawing.Image)
    ''' <summary>
    ''' Fetches small shell icons for Dependencies, Related and Attachments in one call, so the
    ''' first read loads all three groups and their associations.
    ''' </summary>
    ReadOnly Property EntityIcons As Dictionary(Of IEntity, Drawing.Image)
        Get
            If _entityIcons Is Nothing Then
                _entityIcons = VaultService.GetEntityIcons(Dependencies.Concat(Related.Concat(Attachments) _
                                                                  .ToArray), Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small)
            End If
            Return _entityIcons
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the dependency attachments classified as design visualizations and caches them as
    ''' an array.
    ''' </summary>
    ReadOnly Property DependencyDesignVizualizations As IEnumerable(Of FileIteration)
        Get
            If _dependencyDesignVizualizations Is Nothing Then
                _dependencyDesignVizualizations = DependencyAttachments _
                    .Where(Function(x) x.FileClassification = FileClassification.DesignVisualization) _
                    .ToArray
            End If
            Return _dependencyDesignVizualizations
        End Get
    End Property
    ''' <summary>
    ''' Same filter as above, applied to the attachments of related files.
    ''' </summary>
    ReadOnly Property RelatedDesignVisualizations As IEnumerable(Of FileIteration)
        Get
            If _relatedDesignVisualizations Is Nothing Then
                _relatedDesignVisualizations = RelatedAttachments _
                    .Where(Function(x) x.FileClassification = FileClassification.DesignVisualization) _
                    .ToArray
            End If
            Return _relatedDesignVisualizations
        End Get
    End Property
    Private _dependencyDesignVizualizations As IEnumerable(Of FileIteration)
    Private _relatedDesignVisualizations As IEnumerable(Of FileIteration)
    Private _designVisualizationsByParentId As New Dictionary(Of Long, IEnumerable(Of FileIteration))
    ''' <summary>
    ''' Builds on AttachmentsByParentId, so only attachments of this parent are considered. An
    ''' unknown parent id caches and returns an empty array.
    ''' </summary>
    ReadOnly Property DesignVisualizationsByParentId(parentId As Long) As IEnumerable(Of FileIteration)
        Get
            If _designVisualizationsByParentId.ContainsKey(parentId) Then
            Else
                Dim list = AttachmentsByParentId(parentId) _
                    .Where(Function(x) x.FileClassification = FileClassification.DesignVisualization) _
                    .ToArray

                _designVisualizationsByParentId.Add(parentId, list)
            End If
            Return _designVisualizationsByParentId(parentId)
        End Get
    End Property


    ''' <summary>
    ''' Keeps only the dependency attachments classified as design representations.
    ''' </summary>
    ReadOnly Property DependencyDesignRepresentations As IEnumerable(Of FileIteration)
        Get
            If _dependencyDesignRepresentations Is Nothing Then
                _dependencyDesignRepresentations = DependencyAttachments _
                    .Where(Function(x) x.FileClassification = FileClassification.DesignRepresentation) _
                    .ToArray
            End If
            Return _dependencyDesignRepresentations
        End Get
    End Property
    ''' <summary>
    ''' Keeps only the related-file attachments classified as design representations.
    ''' </summary>
    ReadOnly Property RelatedDesignRepresentations As IEnumerable(Of FileIteration)
        Get
            If _relatedDesignRepresentations Is Nothing Then
                _relatedDesignRepresentations = RelatedAttachments _
                    .Where(Function(x) x.FileClassification = FileClassification.DesignRepresentation) _
                    .ToArray
            End If
            Return _relatedDesignRepresentations
        End Get
    End Property
    Private _dependencyDesignRepresentations As IEnumerable(Of FileIteration)
    Private _relatedDesignRepresentations As IEnumerable(Of FileIteration)
    Private _designRepresentationsByParentId As New Dictionary(Of Long, IEnumerable(Of FileIteration))
    ''' <summary>
    ''' Per-parent version of the filter above, with the same caching and the same empty result for
    ''' unknown ids.
    ''' </summary>
    ReadOnly Property DesignRepresentationsByParentId(parentId As Long) As IEnumerable(Of FileIteration)
        Get
            If _designRepresentationsByParentId.ContainsKey(parentId) Then
            Else
                Dim list = AttachmentsByParentId(parentId) _
                         .Where(Function(x) x.FileClassification = FileClassification.DesignRepresentation) _
                         .ToArray

                _designRepresentationsByParentId.Add(parentId, list)
            End If
            Return _designRepresentationsByParentId(parentId)
        End Get
    End Property

    Private _allAssociations As IEnumerable(Of FileAssocLite)
    ''' <summary>
    ''' One association query for the top file with every flag set. The result becomes a fixed array
    ''' after the root check below.
    ''' </summary>
    ReadOnly Property AllAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _allAssociations Is Nothing Then
                Dim associations = VaultService _
                    .GetFileAssociationLites(TopFile.ToSingleArray, VersionGatheringOption, True, True, _
                                         True, True, True, _
                                         True, True) _
                    .ToList

                ' When no returned association names the top file as a child, an extra entry with
                ' ParFileId 0 and Id -1 is added. The top file then still appears as a child,
                ' which Properties relies on when it collects ids from CldFileId.
                If associations.Any(Function(r) r.CldFileId = TopFile.EntityIterationId) = False Then
                    Dim a As New FileAssocLite With {.ParFileId = 0, .Id = -1, .Typ = AssociationType.Dependency, .ExpectedVaultPath = String.Empty, .CldFileId = TopFile.EntityIterationId}
                    associations.Add(a)
                End If

                _allAssociations = associations.ToArray
            End If
            Return _allAssociations
        End Get
    End Property
    Private _dependencyAllAssociations As IEnumerable(Of FileAssocLite)

    ''' <summary>
    ''' Always starts with the same root entry (ParFileId 0, child TopFile), even when the server
    ''' returns nothing. As a result the top file is always among Dependencies, and
    ''' ChildrenByParentId(0) returns it.
    ''' </summary>
    ReadOnly Property DependencyAllAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _dependencyAllAssociations Is Nothing Then
                Dim l As New List(Of FileAssocLite)

                Dim a As New FileAssocLite With {.ParFileId = 0, .Id = -1, .Typ = AssociationType.Dependency, .ExpectedVaultPath = String.Empty, .CldFileId = TopFile.EntityIterationId}
                l.Add(a)

                ' Uses a different flag pattern from AllAssociations, so the two lists need not
                ' match.
                l.AddRange(VaultService.GetFileAssociationLites(TopFile.ToSingleArray, VersionGatheringOption, False, False, False, False, _
                                             True, True, True))

                _dependencyAllAssociations = l.ToArray()
            End If
            Return _dependencyAllAssociations
        End Get
    End Property
#End Region

#Region "Files"
    Private _dependencies As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Collects every child id in the dependency associations, root included, and fetches all of
    ''' them in one batch. It keeps the Values of the returned dictionary as an array.
    ''' </summary>
    ReadOnly Property Dependencies As IEnumerable(Of FileIteration)
        Get
            If _dependencies Is Nothing Then
                _dependencies = VaultService.Connection.FileManager _
                    .GetFilesByIterationIds(DependencyAllAssociations _
                                            .Select(Function(r) r.CldFileId) _
                                            .ToArray).Values _
                    .ToArray

                _dependencies.RemoveDuplicates
            End If

            Return _dependencies
        End Get
    End Property
    Private ReadOnly _parentsByChildId As New Dictionary(Of Double, IEnumerable(Of FileIteration))
    ''' <summary>
    ''' Finds the associations in AllAssociations where this file is the child, then keeps the
    ''' members of Parents whose iteration id equals one of their ParFileId values. A parent that
    ''' GetFileParents did not return is left out.
    ''' </summary>
    ReadOnly Property ParentsByChildId(childId As Double) As IEnumerable(Of FileIteration)
        Get
            If _parentsByChildId.ContainsKey(childId) Then
            Else
                Dim a = AllAssociations.Where(Function(x) x.CldFileId = childId).ToArray

                Dim parents = Me.Parents _
                    .Where(Function(x) a _
                           .Any(Function(x2) x.EntityIterationId = x2.ParFileId)).ToArray

                Dim l As IEnumerable(Of FileIteration) = parents
                l.RemoveDuplicates

                ' This cast expects l to still hold an array after RemoveDuplicates.
                parents = CType(l, FileIteration())

                _parentsByChildId.Add(childId, parents)
            End If
            Return _parentsByChildId(childId)
        End Get
    End Property
    Private _parents As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Asks for the parents of every Dependencies and Related file in a single call. It passes
    ''' Default for version gathering rather than the instance option.
    ''' </summary>
    ReadOnly Property Parents As IEnumerable(Of FileIteration)
        Get
            If _parents Is Nothing Then
                Dim fileIds = Dependencies _
                    .Concat(Related) _
                    .Select(Function(x) x.EntityIterationId).ToArray

                _parents = VaultService.GetFileParents(fileIds, True, False, Currency.VersionGatheringOption.Default)
            End If
            Return _parents
        End Get
    End Property
    Private ReadOnly _childrenByParentId As New Dictionary(Of Double, IEnumerable(Of FileIteration))
    ''' <summary>
    ''' Direct children within the dependency tree only. It matches DependencyAllAssociations
    ''' entries with this ParFileId against the Dependencies files, so passing 0 returns the top
    ''' file through the root entry.
    ''' </summary>
    ReadOnly Property ChildrenByParentId(parentId As Double) As IEnumerable(Of FileIteration)
        Get
            If _childrenByParentId.ContainsKey(parentId) Then
            Else
                Dim a = DependencyAllAssociations.Where(Function(x) x.ParFileId = parentId).ToArray

                Dim children = Dependencies _
                    .Where(Function(t) a _
                           .Any(Function(child) t.EntityIterationId = child.CldFileId)).ToArray

                _childrenByParentId.Add(parentId, children)
            End If
            Return _childrenByParentId(parentId)
        End Get
    End Property

    Private _drawings As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' The suffix test ignores case because of ToUpper. It has no dot check, so "A.dwg" and a name
    ''' ending in "xidw" both match.
    ''' </summary>
    ReadOnly Property Drawings As IEnumerable(Of FileIteration)
        Get
            If _drawings Is Nothing Then
                _drawings = Related.Where(Function(x) x.EntityName.ToUpper.EndsWith("DWG") OrElse x.EntityName.ToUpper.EndsWith("IDW")).ToArray
            End If
            Return _drawings
        End Get
    End Property

    Private _relatedAllAssociations As IEnumerable(Of FileAssocLite)
    ''' <summary>
    ''' A separate association query with its own flag pattern. Its parent ids feed Related, and its
    ''' child ids feed RelatedAttachmentAssociations.
    ''' </summary>
    ReadOnly Property RelatedAllAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _relatedAllAssociations Is Nothing Then
                _relatedAllAssociations = VaultService _
                    .GetFileAssociationLites(TopFile.ToSingleArray, VersionGatheringOption, False, False, _
                                         True, False, True, _
                                         True, True).ToArray
            End If
            Return _relatedAllAssociations
        End Get
    End Property
    Private _related As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Related files are the parents in RelatedAllAssociations, excluding ParFileId 0 and any file
    ''' already in Dependencies, so the two groups share no ids. For example, a drawing with id 50
    ''' that is the parent of top file 10 gives ParFileId 50; id 50 is not a dependency, so it lands
    ''' here.
    ''' </summary>
    ReadOnly Property Related As IEnumerable(Of FileIteration)
        Get
            If _related Is Nothing Then
                _related = Enumerable.Empty(Of FileIteration)()

                Dim q = RelatedAllAssociations.Where(Function(file) file.ParFileId <> 0).
                        Where(Function(file) (Dependencies.Any(Function(t) t.EntityIterationId = file.ParFileId)) = False).
                        Select(Function(file) file.ParFileId).ToArray

                ' The fetch is skipped when no id is left, and the empty sequence set above is
                ' kept.
                If q.Any = True Then
                    _related = VaultService.Connection.FileManager.GetFilesByIterationIds(q).Values.ToArray
                End If

                _related.RemoveDuplicates
            End If

            Return _related
        End Get
    End Property

    Private _dependencyAttachments As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Fetches the attachment files whose parent is a dependency, in one batch. It stays empty when
    ''' there are no dependencies or no matching ids.
    ''' </summary>
    ReadOnly Property DependencyAttachments As IEnumerable(Of FileIteration)
        Get
            If _dependencyAttachments Is Nothing Then
                _dependencyAttachments = Enumerable.Empty(Of FileIteration)()

                If Dependencies.Any = True Then
                    Dim ids = DependencyAttachmentAssociations.Where(Function(fileAssociationLite) _
                    Dependencies.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId)).Select(Function(fileAssociationLite) fileAssociationLite.CldFileId).ToArray

                    If ids.Any = True Then
                        _dependencyAttachments = VaultService.Connection.FileManager.GetFilesByIterationIds(ids).Values.ToArray
                        _dependencyAttachments.RemoveDuplicates
                    End If
                End If
            End If
            Return _dependencyAttachments
        End Get
    End Property
    Private _dependencyAttachmentAssociations As IEnumerable(Of FileAssocLite)
    ''' <summary>
    ''' Keeps an attachment association only when its parent appears as a child in
    ''' DependencyAllAssociations and is also a file in Dependencies.
    ''' </summary>
    ReadOnly Property DependencyAttachmentAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _dependencyAttachmentAssociations Is Nothing Then

                _dependencyAttachmentAssociations = Enumerable.Empty(Of FileAssocLite)()
                If Dependencies.Any = True Then
                    Dim validFileAssocs = AttachmentAssociations.Where(Function(x) DependencyAllAssociations.Any(Function(x2) x2.CldFileId = x.ParFileId)).ToArray

                    _dependencyAttachmentAssociations = validFileAssocs.Where(Function(fileAssociationLite) Dependencies.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId)).Select(Function(fileAssociationLite) fileAssociationLite).ToArray
                End If
            End If
            Return _dependencyAttachmentAssociations
        End Get
    End Property

    Private _relatedAttachments As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Same as DependencyAttachments, but for attachments whose parent is in Related.
    ''' </summary>
    ReadOnly Property RelatedAttachments As IEnumerable(Of FileIteration)
        Get
            If _relatedAttachments Is Nothing Then
                _relatedAttachments = Enumerable.Empty(Of FileIteration)()

                If Related.Any = True Then
                    Dim ids = RelatedAttachmentAssociations.Where(Function(fileAssociationLite) _
                    Related.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId)).Select(Function(fileAssociationLite) fileAssociationLite.CldFileId).ToArray

                    If ids.Any = True Then
                        _relatedAttachments = VaultService.Connection.FileManager.GetFilesByIterationIds(ids).Values.ToArray
                        _relatedAttachments.RemoveDuplicates
                    End If
                End If
            End If
            Return _relatedAttachments
        End Get
    End Property
    Private _relatedAttachmentAssociations As IEnumerable(Of FileAssocLite)
    ''' <summary>
    ''' Keeps an attachment association only when its parent appears as a child in
    ''' RelatedAllAssociations and is also a file in Related.
    ''' </summary>
    ReadOnly Property RelatedAttachmentAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _relatedAttachmentAssociations Is Nothing Then
                _relatedAttachmentAssociations = Enumerable.Empty(Of FileAssocLite)()
                If Related.Any = True Then
                    Dim validFileAssocs = AttachmentAssociations.Where(Function(x) RelatedAllAssociations.Any(Function(x2) x2.CldFileId = x.ParFileId)).ToArray

                    _relatedAttachmentAssociations = validFileAssocs.Where(Function(fileAssociationLite) Related.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId)).Select(Function(fileAssociationLite) fileAssociationLite).ToArray
                End If
            End If
            Return _relatedAttachmentAssociations
        End Get
    End Property

    Private _attachmentsByParentId As New Dictionary(Of Long, IEnumerable(Of FileIteration))
    ''' <summary>
    ''' Takes the AttachmentAssociations entries with this parent and returns the Attachments files
    ''' matching their child ids. Unknown parents cache an empty array.
    ''' </summary>
    ReadOnly Property AttachmentsByParentId(parentId As Long) As IEnumerable(Of FileIteration)
        Get
            If _attachmentsByParentId.ContainsKey(parentId) Then
            Else
                Dim a = AttachmentAssociations.Where(Function(x) x.ParFileId = parentId).ToArray
                Dim children = Attachments _
                    .Where(Function(x) a _
                           .Any(Function(x2) x.EntityIterationId = x2.CldFileId)).ToArray

                _attachmentsByParentId.Add(parentId, children)
            End If
            Return _attachmentsByParentId(parentId)
        End Get
    End Property

    Private _attachmentAssociations As IEnumerable(Of FileAssocLite)
    ''' <summary>
    ''' A single attachment query covers Related and Dependencies together. Associations whose
    ''' parent is in neither group are then dropped, and this shared list feeds both attachment
    ''' branches.
    ''' </summary>
    ReadOnly Property AttachmentAssociations As IEnumerable(Of FileAssocLite)
        Get
            If _attachmentAssociations Is Nothing Then
                Dim validFileAssocs = VaultService.GetFileAssociationLiteAttachements(Related.Concat(Dependencies), True)

                _attachmentAssociations = validFileAssocs.Where(Function(fileAssociationLite) Related.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId) OrElse Dependencies.Any(Function(x) x.EntityIterationId = fileAssociationLite.ParFileId)).Select(Function(fileAssociationLite) fileAssociationLite).ToArray
            End If

            Return _attachmentAssociations
        End Get
    End Property
    Private _attachments As IEnumerable(Of FileIteration)
    ''' <summary>
    ''' Loads every attachment child in one batch. It stays empty when there are no attachment
    ''' associations, so an empty id list is never sent.
    ''' </summary>
    ReadOnly Property Attachments As IEnumerable(Of FileIteration)
        Get
            If _attachments Is Nothing Then
                _attachments = Enumerable.Empty(Of FileIteration)()

                If AttachmentAssociations.Any = True Then
                    _attachments = VaultService.Connection.FileManager.GetFilesByIterationIds(AttachmentAssociations.Select(Function(x) x.CldFileId)).Values.ToArray
                    _attachments.RemoveDuplicates
                End If
            End If
            Return _attachments
        End Get
    End Property
#End Region

#Region "Properties"
    Private _properties As IEnumerable(Of PropInst)
    ''' <summary>
    ''' Reads all FILE property definitions and then requests their values for every child id in
    ''' AllAssociations in one call. The top file is included because of the root entry added there.
    ''' </summary>
    ReadOnly Property Properties As IEnumerable(Of PropInst)
        Get
            If _properties Is Nothing Then
                Dim propDefIds = VaultService("FILE").Select(Function(pd) pd.Id).ToArray
                _properties = VaultService.Connection.WebServiceManager.PropertyService.GetProperties("FILE", AllAssociations.Select(Function(f) f.CldFileId).ToArray,
                                                                                        propDefIds)
            End If
            Return _properties
        End Get
    End Property

    Private ReadOnly _propertiesByParentId As New Dictionary(Of Long, IEnumerable(Of PropInst))
    ''' <summary>
    ''' Filters the cached Properties by EntityId, so the id passed here is the file whose values
    ''' are wanted.
    ''' </summary>
    ReadOnly Property PropertiesByParentId(parentId As Long) As IEnumerable(Of PropInst)
        Get
            If _propertiesByParentId.ContainsKey(parentId) Then
            Else
                _propertiesByParentId.Add(parentId, Properties.Where(Function(x) x.EntityId = parentId).ToArray)
            End If
            Return _propertiesByParentId(parentId)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Both convenience constructors convert their argument to a FileIteration and pass it to the
    ''' main constructor, so none of them contacts the server.
    ''' </summary>
    Sub New(ent As Currency.Entities.IEntity, Optional gathering As Currency.VersionGatheringOption = Currency.VersionGatheringOption.Default)
        Me.New(ent.ToFileIteration(), gathering)
    End Sub

    Sub New(ent As File, gathering As Currency.VersionGatheringOption)
        Me.New(ent.Entity.ToFileIteration(), gathering)
    End Sub

    ''' <summary>
    ''' Only stores the values and does not validate them, so any problem with the file shows up at
    ''' the first getter that uses it.
    ''' </summary>
    Sub New(ent As FileIteration, gathering As Currency.VersionGatheringOption)
        VersionGatheringOption = gathering
        TopFile = ent
    End Sub
End Class
End Namespace
