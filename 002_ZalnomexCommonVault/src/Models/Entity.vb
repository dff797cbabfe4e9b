' Wraps a Vault IEntity as a bindable tree node for WPF, with a name and display name, lazily
' cached thumbnail and icons, UI flags, and a lazily loaded collection of related nodes. Each
' setter returns early on an unchanged value and otherwise raises PropertyChanged, often for
' dependent names as well, so bound views refresh. The first read of SubEntities fills the
' collection through the shared VaultService connection, choosing the query by entity class, and
' Reverse selects parents instead of children. Assigning Entity clears the per-instance caches so
' they reload from the new entity, while category icons sit in one dictionary shared by all
' instances. Changes to the current children collection are re-raised as
' SubEntitiesCollectionChanged.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension

Namespace Models


    Public Class Entity
        Implements INotifyPropertyChanged


        Private _EntityName As String

        Public Property EntityName As String
            Get
                Return _EntityName
            End Get
            Set(ByVal value As String)
                If String.Equals(_EntityName, value, StringComparison.Ordinal) Then
                    Return
                End If

                _EntityName = value
                ' EntityDisplayName is also announced because its getter falls back to EntityName
                ' when no display name is stored.
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(EntityDisplayName)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(EntityName)))
            End Set
        End Property

        Private __entityDisplayName As String

        Private Property _entityDisplayName As String
            Get
                Return __entityDisplayName
            End Get
            Set(ByVal value As String)
                If String.Equals(__entityDisplayName, value, StringComparison.Ordinal) Then
                    Return
                End If

                __entityDisplayName = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(EntityDisplayName)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_entityDisplayName)))
            End Set
        End Property

        Public Property EntityDisplayName As String
            Get
                ' A Nothing, empty or whitespace-only stored name counts as unset. For example,
                ' with a stored name of "  " and EntityName "A-100", the result is "A-100".
                Return If(String.IsNullOrWhiteSpace(_entityDisplayName), Me.EntityName, _entityDisplayName)
            End Get
            Set(ByVal value As String)
                ' The comparison uses the effective value, not the stored one. With EntityName
                ' "A-100" and no stored display name, setting "A-100" returns here, so nothing is
                ' stored and later EntityName changes still show through.
                If String.Equals(Me.EntityDisplayName, value, StringComparison.Ordinal) Then
                    Return
                End If

                _entityDisplayName = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(EntityDisplayName)))
            End Set
        End Property

        Private _Entity As IEntity

        Public Property Entity As IEntity
            Get
                Return _Entity
            End Get
            Set(ByVal value As IEntity)
                If Equals(_Entity, value) Then
                    Return
                End If

                ' Cached thumbnail, type icon and children are cleared here. Listeners are told to
                ' re-read them, along with the category icon.
                _Entity = value
                __thumbnail = Nothing
                __typeIcon = Nothing
                ' The handler is detached before the collection is dropped, so the old collection
                ' stops forwarding its changes through SubEntitiesCollectionChanged.
                If __subEntities IsNot Nothing Then RemoveHandler __subEntities.CollectionChanged, AddressOf SubCollectionChanged
                ' This writes the backing field directly, which skips the private setter's
                ' notices. The SubEntities notice below covers that.
                __subEntities = Nothing
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SubEntities)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Thumbnail)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TypeIcon)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CategoryIcon)))
                OnPropertyChanged(New PropertyChangedEventArgs("Entity"))
            End Set
        End Property

        ''' <summary>
        ''' A single service is shared by every instance and defaults to VaultService.Instance. All
        ''' child and parent loading in SubEntities goes through its Connection and helper methods.
        ''' </summary>
        Public Shared Property VaultService As Services.VaultService = Services.VaultService.Instance

        Private _EntityCheckboxChecked As Boolean = False

        Public Property EntityCheckboxChecked As Boolean
            Get
                Return _EntityCheckboxChecked
            End Get
            Set(ByVal value As Boolean)
                If _EntityCheckboxChecked = value Then
                    Return
                End If

                _EntityCheckboxChecked = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(EntityCheckboxChecked)))

            End Set
        End Property

        Private _BreakTreeBuild As Boolean = False

        ''' <summary>
        ''' When this is True at the first read of SubEntities, no query runs, and the empty
        ''' collection created there stays cached.
        ''' </summary>
        Public Property BreakTreeBuild As Boolean
            Get
                Return _BreakTreeBuild
            End Get
            Set(ByVal value As Boolean)
                If _BreakTreeBuild = value Then
                    Return
                End If

                _BreakTreeBuild = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SubEntities)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(BreakTreeBuild)))

            End Set
        End Property

        Private _Reverse As Boolean = False

        ''' <summary>
        ''' When True, SubEntities lists parents (items using this item, files using this file)
        ''' instead of children. Folders then get no entries, and custom entities are unaffected.
        ''' </summary>
        Public Property Reverse As Boolean
            Get
                Return _Reverse
            End Get
            Set(ByVal value As Boolean)
                If _Reverse = value Then
                    Return
                End If

                _Reverse = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SubEntities)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Reverse)))

            End Set
        End Property

        Private _IsExpanded As Boolean = False

        Public Property IsExpanded As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(ByVal value As Boolean)
                If _IsExpanded = value Then
                    Return
                End If

                _IsExpanded = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsExpanded)))

            End Set
        End Property

        Private _IsSelected As Boolean = False

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                If _IsSelected = value Then
                    Return
                End If

                _IsSelected = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSelected)))

            End Set
        End Property

        ''' <summary>
        ''' Children load once, on the first read, and the result is cached. Changing Entity clears
        ''' the cache. Changing Reverse or BreakTreeBuild afterwards raises change notices but does
        ''' not rebuild, because the backing field is no longer Nothing.
        ''' </summary>
        Public Property SubEntities As ObservableCollection(Of Entity)
            Get
                ' The collection is assigned before any loading. Later reads return it as it
                ' stands, including when the load was skipped by BreakTreeBuild or by an entity
                ' class that no case handles.
                If _subEntities Is Nothing Then
                    _subEntities = New ObservableCollection(Of Entity)
                    ' The handler is attached before the adds, so every Add below is re-raised as
                    ' SubEntitiesCollectionChanged.
                    AddHandler _subEntities.CollectionChanged, AddressOf SubCollectionChanged

                    If Not BreakTreeBuild Then
                        ' The wait cursor is set for the server calls. The Finally block clears
                        ' the override even when a call throws or Exit Select leaves early.
                        Mouse.OverrideCursor = Cursors.Wait
                        Try
                        ' The class id chooses the query. Any id other than the four handled
                        ' leaves the collection empty.
                        Select Case Me.Entity.EntityClass.ServerId
                            Case "ITEM"
                                If Reverse Then
                                    ' The BOM is taken as of today's date with the Latest view.
                                    ' Parents are kept in the returned structure: they are what this view lists.
                                    Dim bom = VaultService.Connection.WebServiceManager.ItemService.GetItemBOMByItemIdAndDate(Me.Entity.EntityIterationId, Date.Today, BOMTyp.Latest, BOMViewEditOptions.None)
                                    ' The BOM holds associations in both directions. Only
                                    ' associations whose child is this item are kept, and then the
                                    ' revisions named as their parents. For example, with
                                    ' {P1→this, P2→this, this→C1}, the items with Id P1 and P2
                                    ' remain.
                                    If Not bom.ItemAssocArray Is Nothing AndAlso bom.ItemAssocArray.Any Then
                                        Dim assoc As ItemAssoc() = bom.ItemAssocArray.Where(Function(x) x.CldItemID = Me.Entity.EntityIterationId).ToArray()
                                        Dim items = bom.ItemRevArray.Where(Function(x) assoc.Any(Function(x2) x2.ParItemID = x.Id)).ToArray()
                                        If items.Any Then
                                            Dim icons = VaultService.GetEntityIcons(items.ToItemRevisions(), ShellIconSize.Small)
                                            ' Entries are added in name order, and each child is
                                            ' built with this node as its last argument.
                                            For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                                _subEntities.Add(icon.Key.ToEntity(icon.Value, Nothing, Nothing, Me))
                                            Next
                                        End If
                                    End If
                                Else
                                    ' Forward direction: the BOM associations of this item's
                                    ' iteration. Without any, Exit Select leaves the collection
                                    ' empty.
                                    Dim itemAssocs As ItemAssoc() = VaultService.Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(New Long() {Entity.EntityIterationId}, False)
                                    If itemAssocs Is Nothing OrElse Not itemAssocs.Any Then
                                        Exit Select
                                    End If
                                    ' Items are fetched by the iteration ids taken from the
                                    ' associations, and only the dictionary's values are used.
                                    Dim items = VaultService.Connection.ItemManager.GetItemsByIterationId(itemAssocs.ToItemIds()).Values
                                    Dim icons = VaultService.GetEntityIcons(items.ToArray(), ShellIconSize.Small)

                                    For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                        _subEntities.Add(icon.Key.ToEntity(icon.Value, Nothing, Nothing, Me))
                                    Next
                                End If
                            Case "FLDR"
                                Dim folders As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder)
                                ' Folders have no reverse listing, so a reversed folder node stays
                                ' empty.
                                If Me.Reverse Then Exit Select
                                folders = VaultService.Connection.FolderManager.GetChildFolders(Me.Entity.ToFolder(), False, False)

                                Dim icons = VaultService.GetEntityIcons(folders, ShellIconSize.Small)

                                For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                    _subEntities.Add(icon.Key.ToEntity(icon.Value, Nothing, Nothing, Me))
                                Next
                            Case "FILE"
                                If Me.Reverse Then
                                    ' Parents are gathered for this file's iteration alone, using
                                    ' the Latest gathering option.
                                    Dim links = VaultService.GetFileParents(Me.Entity.EntityIterationId.ToSingleArray(), True, False, VersionGatheringOption.Latest)
                                    Dim icons = VaultService.GetEntityIcons(links, ShellIconSize.Small)
                                    Dim iconStates As New Dictionary(Of IEntity, Drawing.Image)
                                    iconStates = VaultService.GetEntityStateIcons(links, ShellIconSize.Small)

                                    For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                        ' State icons are matched by iteration id rather than by
                                        ' key equality. When no id matches, FirstOrDefault yields
                                        ' a default pair whose Value is Nothing.
                                        _subEntities.Add(icon.Key.ToEntity(icon.Value, iconStates.FirstOrDefault(Function(x) x.Key.EntityIterationId = icon.Key.EntityIterationId).Value, Nothing, Me))
                                    Next
                                Else
                                    ' Children are gathered with the VersionGatheringOption of
                                    ' this node's own file, not a fixed option.
                                    Dim links = VaultService.GetFileChildren(Me.Entity, True, Me.ToFile().VersionGatheringOption)

                                    Dim icons = VaultService.GetEntityIcons(links, ShellIconSize.Small)
                                    Dim iconStates As New Dictionary(Of IEntity, Drawing.Image)
                                    iconStates = VaultService.GetEntityStateIcons(links, ShellIconSize.Small)

                                    For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                        _subEntities.Add(icon.Key.ToEntity(icon.Value, iconStates.FirstOrDefault(Function(x) x.Key.EntityIterationId = icon.Key.EntityIterationId).Value, Nothing, Me))
                                    Next
                                End If
                            Case "CUSTENT"
                                ' Linked entities are listed the same way in both directions and
                                ' receive no state icon.
                                Dim links = VaultService.GetLinkedEntities(Me.Entity)
                                Dim icons = VaultService.GetEntityIcons(links, ShellIconSize.Small)

                                For Each icon In icons.OrderBy(Function(x) x.Key.EntityName)
                                    Dim cust As Entity = icon.Key.ToEntity(icon.Value, Nothing, Nothing, Me)
                                    _subEntities.Add(cust)
                                Next

                        End Select
                        Finally
                        Mouse.OverrideCursor = Nothing
                        End Try
                    End If

                End If
                Return _subEntities
            End Get
            Set(ByVal value As ObservableCollection(Of Entity))
                ' This reads the SubEntities getter, so on a node not yet loaded it queries the
                ' server before comparing.
                If Equals(SubEntities, value) Then
                    Return
                End If

                RemoveHandler _subEntities.CollectionChanged, AddressOf SubCollectionChanged
                _subEntities = value
                If _subEntities IsNot Nothing Then
                    ' Removing before adding keeps at most one subscription on the new collection.
                    RemoveHandler _subEntities.CollectionChanged, AddressOf SubCollectionChanged
                    AddHandler _subEntities.CollectionChanged, AddressOf SubCollectionChanged
                End If
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SubEntities)))
            End Set
        End Property

        Private __subEntities As ObservableCollection(Of Entity)

        ''' <summary>
        ''' This wrapper raises the SubEntities notice whenever the backing field changes through
        ''' it, including on the getter's first creation of the collection.
        ''' </summary>
        Private Property _subEntities As ObservableCollection(Of Entity)
            Get
                Return __subEntities
            End Get
            Set(ByVal value As ObservableCollection(Of Entity))
                If Equals(_subEntities, value) Then
                    Return
                End If

                __subEntities = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SubEntities)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_subEntities)))
            End Set
        End Property

        Private __thumbnail As BitmapImage

        Private Property _thumbnail As BitmapImage
            Get
                Return __thumbnail
            End Get
            Set(ByVal value As BitmapImage)
                If Equals(__thumbnail, value) Then
                    Return
                End If

                __thumbnail = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Thumbnail)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_thumbnail)))
            End Set
        End Property

        ''' <summary>
        ''' The thumbnail is fetched from the entity on first read and cached until Entity changes.
        ''' A Nothing result is fetched again on the next read.
        ''' </summary>
        Public Property Thumbnail As BitmapImage
            Get
                If _thumbnail Is Nothing Then
                    _thumbnail = Me.Entity.Thumbnail()
                End If
                Return _thumbnail
            End Get
            Set(ByVal value As BitmapImage)
                ' The comparison goes through the getter, so it may fetch the current thumbnail
                ' before deciding.
                If Equals(Me.Thumbnail, value) Then
                    Return
                End If

                _thumbnail = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Thumbnail)))
            End Set
        End Property

        Private __typeIcon As BitmapImage

        Private Property _typeIcon As BitmapImage
            Get
                Return __typeIcon
            End Get
            Set(ByVal value As BitmapImage)
                If Equals(__typeIcon, value) Then
                    Return
                End If

                __typeIcon = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TypeIcon)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_typeIcon)))
            End Set
        End Property

        Public Property TypeIcon As BitmapImage
            Get
                If _typeIcon Is Nothing Then
                    ' A type icon passed to a constructor is already stored, so this fetch runs
                    ' only when none was given or after Entity was changed.
                    _typeIcon = Me.Entity.TypeIcon()
                End If
                Return _typeIcon
            End Get
            Set(ByVal value As BitmapImage)
                If Equals(Me.TypeIcon, value) Then
                    Return
                End If

                _typeIcon = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TypeIcon)))
            End Set
        End Property

        ''' <summary>
        ''' One cache is shared across all instances and keyed by category name. The first icon
        ''' loaded for a name serves every later entity in that category.
        ''' </summary>
        Private Shared Property _categoryIcon As New Dictionary(Of String, BitmapImage)

        Public Property CategoryIcon As BitmapImage
            Get
                ' Category() is called up to three times per read. An entity whose category name
                ' is not yet cached adds its own icon.
                If Not _categoryIcon.ContainsKey(Me.Entity.Category().Name) Then
                    _categoryIcon.Add(Me.Entity.Category().Name, Me.Entity.CategoryIcon())
                End If
                Return _categoryIcon(Me.Entity.Category().Name)
            End Get
            Set(ByVal value As BitmapImage)
                If Equals(Me.CategoryIcon, value) Then
                    Return
                End If

                ' This replaces the shared entry, so every entity with the same category name
                ' returns the new icon. Only this instance raises a notice.
                _categoryIcon(Me.Entity.Category().Name) = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CategoryIcon)))
            End Set
        End Property

        ''' <summary>
        ''' The original sender is passed on, so listeners receive the collection itself rather than
        ''' this node.
        ''' </summary>
        Private Sub SubCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            RaiseEvent SubEntitiesCollectionChanged(sender, e)
        End Sub

        Public Sub New()


        End Sub

        ''' <summary>
        ''' Only EntityName goes through its property. The entity goes straight into the field,
        ''' skipping the Entity setter's cache clearing and notices. A Nothing entity leaves
        ''' EntityName Nothing.
        ''' </summary>
        Public Sub New(entity As IEntity)
            EntityName = entity?.EntityName
            Me._Entity = entity
        End Sub

        ''' <summary>
        ''' Adds a preset type icon on top of the single-argument constructor.
        ''' </summary>
        Public Sub New(entity As IEntity, typeIcon As Drawing.Image)
            Me.New(entity)
            If typeIcon IsNot Nothing Then
                ' The image is copied into a new Bitmap for conversion, and that copy is disposed
                ' once the BitmapImage exists.
                Using typeBitmap As New Drawing.Bitmap(typeIcon)
                    _typeIcon = typeBitmap.ToBitmapImage()
                End Using
            End If

        End Sub

        Public Sub New(entity As IEntity, typeIcon As Drawing.Image, informationIcon As Drawing.Image)
            Me.New(entity, typeIcon)

        End Sub

        ''' <summary>
        ''' Raised for every change to the collection currently held as children, including the adds
        ''' made during the lazy load.
        ''' </summary>
        Public Event SubEntitiesCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises the event on the calling thread. Being Protected, it lets derived classes raise
        ''' notices for their own properties.
        ''' </summary>
        Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, eventArgs)
        End Sub

    End Class

End Namespace
