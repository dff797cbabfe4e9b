' Hosts a Vault grid that extends the framework browser control and connects it to the shared
' VaultService and a VaultBrowserConfiguration. The constructor turns the configuration into
' columns, sort criteria, style, tooltip, hot-cell, context-menu and drag handlers, then binds a
' fresh navigation model as the data source. Content arrives either through LoadSearch, which
' pages results with a bookmark and a More button, or through LoadEntities and ClearEntities. Row
' and cell colours and tooltips are looked up from the configuration's lists on every call, so
' SetItemBackGroundColorToRedIfFileLinkStateIsOutOfDate only has to refill those lists.
' Context-menu entries capture the selection when the menu opens and call VaultService when
' chosen.
Imports System.IO
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Models
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports MenuItem = Autodesk.DataManagement.Client.Framework.Forms.Currency.MenuItem

Namespace Views.Controls
Public Class VaultBrowserControl
    Inherits Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl

    ''' <summary>
    ''' Set in the constructor to the shared VaultService.Instance, so every control instance talks
    ''' to the same connection.
    ''' </summary>
    Private _VaultService As VaultService
    Private _Configuration As VaultBrowserConfiguration
    ''' <summary>
    ''' Raised whenever the navigation model loads, adds, removes or changes its selected content,
    ''' so listeners subscribe to this control instead of to the model.
    ''' </summary>
    Public Event ContentChanged(sender As VaultBrowserControl)
    Private _navigationmodel As ViewVaultNavigationModel
    ''' <summary>
    ''' Each instance of this control holds its own button reference.
    ''' LoadSearch creates a new button only while it is Nothing.
    ''' </summary>
    Private _showMoreButton As Button = Nothing
    ''' <summary>
    ''' Remember which model already carries the LoadSearch handlers, so repeated searches on the
    ''' same model do not stack more handlers, while a newly assigned model gets its own.
    ''' </summary>
    Private _loadedHandlerModel As ViewVaultNavigationModel
    Private _removedHandlerModel As ViewVaultNavigationModel

    Public Property VaultService As VaultService
        Get
            Return _VaultService
        End Get
        Set
            _VaultService = Value
        End Set
    End Property

    Public Property Configuration As VaultBrowserConfiguration
        Get
            Return _Configuration
        End Get
        Set
            _Configuration = Value
        End Set
    End Property

    Public Property NavigationModel As ViewVaultNavigationModel
        Get
            Return _navigationmodel
        End Get
        Set
            _navigationmodel = Value
            ' The setter dereferences Value, so assigning Nothing throws a NullReferenceException.
            AddHandler _navigationmodel.ContentLoaded, Sub() RaiseEvent ContentChanged(Me)
            AddHandler _navigationmodel.ContentAdded, Sub() RaiseEvent ContentChanged(Me)
            AddHandler _navigationmodel.ContentRemoved, Sub() RaiseEvent ContentChanged(Me)
            AddHandler _navigationmodel.SelectedContentChanged, Sub() RaiseEvent ContentChanged(Me)
        End Set
    End Property


    ''' <summary>
    ''' Creates a new <see cref="VaultBrowserControl" />.
    ''' </summary>
    Public Sub New(config As VaultBrowserConfiguration)
        ' Passes an empty array, so the main constructor's ents.Any() check skips AddContent and
        ' the grid starts empty.
        Me.New((New List(Of IEntity)).ToArray(), config)
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="VaultBrowserControl" /> with an initial set of entities.
    ''' </summary>
    ''' <param name="ents">Initial content.</param>
    Public Sub New(ents As IEnumerable(Of IEntity), config As VaultBrowserConfiguration)

        VaultService = Services.VaultService.Instance

        ' Configuration and config are now the same object, so the handler lambdas below that read
        ' config also see later changes made through Configuration, such as refilled row-colour or
        ' tooltip lists.
        Configuration = config

        ' Inject Content Classes and Columns
        config.PropertyExtensionProviders.ForEach(Sub(provider As IPropertyExtensionProvider)
                                                      Configuration.AddPropertyExtensionProvider(provider)
                                                  End Sub)

        ' A column flagged SortBy becomes an initial sort criterion rather than an initial column;
        ' for example, Name with SortBy and Revision without gives one sort criterion on Name and
        ' one initial column, Revision.
        config.Columns.ForEach(Sub(column As Column)

                                   If (Not column.SortBy) Then
                                       Configuration.AddInitialColumn(column.Name)
                                   Else
                                       Configuration.AddInitialSortCriteria(column.Name, True)
                                   End If

                               End Sub)

        Me.OptionsBehavior.MultiSelect = config.MultiSelect


        ' The style and tooltip handlers read config's lists each time they are called, so edits
        ' to those lists show up without rebuilding the control.
        Me.OptionsCustomizations.GetRowStyleHandler =
            Sub(style As Style, ent As IEntity)
                SetEntityControlRowBackColor(ent, style, config.RowColors)
            End Sub

        ' SetEntityControlTooltip returns an empty string when no configured entry matches, so the
        ' incoming tooltip text is discarded in that case.
        Me.OptionsCustomizations.GetCustomTooltipHandler =
            Function(ent As IEntity, propdef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, propertyValue As Object, tooltip As String) As String
                Return SetEntityControlTooltip(ent, propdef, propertyValue, tooltip, config.CellOrRowToolTips)
            End Function


        Me.OptionsCustomizations.GetCellStyleHandler =
            Sub(style As Style, ent As IEntity, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, propertyValue As Object)
                SetEntityControlCellBackColor(ent, style, propDef, propertyValue, config.CellColors)
            End Sub

        ' Hot-cell handlers are registered by property system name, one registration per
        ' configured entry.
        config.HotCellHandlers.ForEach(Sub(x As HotCellHandler)
                                           Me.OptionsCustomizations.RegisterHotCellHandler(x.PropertyDefinitionSystemName, x.Handler)
                                       End Sub)

        ' The handler runs each time a menu is requested and passes the model's SelectedContent at
        ' that moment, so the menu always reflects the current selection.
        AddHandler Me.GetContextMenu,
            Sub(getContextSender As Object, getContextMenuArguments As GetContextMenuArgs)
                AddEntityControlContextMenus(getContextSender, getContextMenuArguments, config, NavigationModel.SelectedContent)
            End Sub

        ' Dragging out of the grid is enabled only when the configuration asks for it; otherwise
        ' no drag source is registered.
        If (config.DragSource) Then
            Me.OptionsDragDrop.DragSource = Function(ent As IEntity, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, entityName As Object) DragFiles(ent, propDef, entityName)
        End If

        Me.OptionsBehavior.EmptyGridMessage = config.EmptyGridMessage
        Me.OptionsBehavior.LoadingMessage = config.LoadingMessage

        ' Assigning through the property attaches the forwarding handlers before any content is
        ' added, so the initial AddContent already raises ContentChanged.
        Me.NavigationModel = New ViewVaultNavigationModel(Nothing)

        If ents IsNot Nothing AndAlso ents.Any() Then
            Me.NavigationModel.AddContent(ents)
        End If

        ' Binding happens last, after the model holds any initial content.
        SetDataSource(Me.Configuration, Me.NavigationModel)


    End Sub

    ''' <summary>
    ''' Runs the search on the calling thread, replaces the model's content with the first page, and
    ''' adds a More button when a bookmark is left over; each click of that button fetches the next
    ''' page with the same search condition.
    ''' </summary>
    Public Sub LoadSearch(searchCondition As SearchConditionList)
        ' The handler is added once per model. Whenever the model reports a load, any More button from
        ' an earlier search is removed so this search can create its own.
        If _loadedHandlerModel IsNot NavigationModel Then
        _loadedHandlerModel = NavigationModel
        AddHandler NavigationModel.ContentLoaded, Sub()
                                                      If _showMoreButton IsNot Nothing Then
                                                          Controls.Remove(_showMoreButton)
                                                          _showMoreButton.Dispose()
                                                          _showMoreButton = Nothing
                                                      End If
                                                  End Sub
        End If


        ' The click handler closes over these locals rather than copies of them, so whatever
        ' FindEntities leaves in bookMark is where the next page request starts.
        Dim bookMark As String = String.Empty
        Dim srchStatus As SrchStatus = Nothing

        ' The model is put into its loading state before the blocking search call.
        Me.NavigationModel.SetContentLoading()

        Dim result = VaultService.FindEntities(searchCondition, True, bookMark, srchStatus)
        Me.NavigationModel.SetContent(result)

        ' A button is created only when a bookmark came back and no button exists yet on this
        ' control.
        If Not String.IsNullOrEmpty(bookMark) AndAlso _showMoreButton Is Nothing Then
            ' The label shows loaded count over total hits; for example, a first page of 100 rows
            ' out of 250 hits reads "More 100/250".
            _showMoreButton = New Button() With {
                .Name = "btnShowMore",
                .Text = "More " & Me.NavigationModel.Content.Count & "/" & srchStatus.TotalHits,
                .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom,
                .Visible = True,
                .TextAlign = ContentAlignment.MiddleCenter,
                .BackColor = SystemColors.Control}

            Controls.Add(_showMoreButton)
            ' Width depends on the label text, so sizing has to follow every text change.
            SetSizeAndLocation(_showMoreButton) 'Respects DPI

            ' Brought to the front so the grid, which fills the control, does not cover the
            ' button.
            _showMoreButton.BringToFront()
            AddHandler _showMoreButton.Click,
                Sub()
                    ' A click after bookMark has become empty removes and disposes the button
                    ' instead of searching again.
                    If (Not String.IsNullOrEmpty(bookMark)) Then
                        ' Status is not requested for later pages, so the total in the label keeps
                        ' the value from the first search.
                        result = VaultService.FindEntities(searchCondition, True, bookMark, Nothing)
                        Me.NavigationModel.AddContent(result)

                        ' The loaded count grows by the page size on each click, e.g. "More
                        ' 200/250" after a second page of 100.
                        _showMoreButton.Text = "More " & Me.NavigationModel.Content.Count & "/" & srchStatus.TotalHits
                        SetSizeAndLocation(_showMoreButton)

                    Else
                        Controls.Remove(_showMoreButton)
                        _showMoreButton.Dispose()
                        _showMoreButton = Nothing

                    End If
                End Sub

            ' Attached once per model, like the ContentLoaded handler; when a removal leaves the
            ' model empty, the button is taken off the control.
            If _removedHandlerModel IsNot NavigationModel Then
            _removedHandlerModel = NavigationModel
            AddHandler NavigationModel.ContentRemoved,
                Sub()
                    ' If Content is Nothing, the nullable negation yields Nothing, the condition
                    ' is false and the button stays.
                    If Not NavigationModel.Content?.Any() Then
                        Controls.Remove(_showMoreButton)
                    End If
                End Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Width is the measured text width plus 10 pixels, height is unchanged, and the button sits 2
    ''' pixels in from the bottom-right corner; e.g. a 800x600 control and a 90x23 button give
    ''' location (708, 575). The right and bottom anchors keep it there on resize.
    ''' </summary>
    Private Sub SetSizeAndLocation(ByRef showMoreButton As Button)
        showMoreButton.Size = New Drawing.Size(TextRenderer.MeasureText(showMoreButton.Text, showMoreButton.Font).Width + 10, showMoreButton.Height)
        showMoreButton.Location = New Point(Width - (showMoreButton.Width + 2), Height - (showMoreButton.Height + 2))
    End Sub

    ''' <summary>
    ''' Replaces rather than appends, because ClearEntities empties the model first.
    ''' </summary>
    Public Sub LoadEntities(ents As IEnumerable(Of IEntity))
        ClearEntities()
        Me.NavigationModel.AddContent(ents)
    End Sub

    ''' <summary>
    ''' Puts the model into its loading state, then removes everything it holds; RemoveContent is
    ''' called only when there is content to remove.
    ''' </summary>
    Public Sub ClearEntities()
        Me.NavigationModel.SetContentLoading()

        If Me.NavigationModel.Content.Any Then
            Me.NavigationModel.RemoveContent(Me.NavigationModel.Content)
        End If
    End Sub

    ''' <summary>
    ''' Clears every row colour and tooltip in the configuration, including ones set elsewhere, then
    ''' reads the FileLinkState property for the given entities as ITEM ids in one web-service call.
    ''' Each entity whose value equals 0 gets a light pink row and a row-wide tooltip. A PropInst
    ''' whose EntityId matches no entity's EntityIterationId makes First throw an
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub SetItemBackGroundColorToRedIfFileLinkStateIsOutOfDate(entities As IEnumerable(Of IEntity))

        Configuration.RowColors.Clear()
        Configuration.CellOrRowToolTips.Clear()


        Dim propInsts As List(Of PropInst) = VaultService.Connection.WebServiceManager.PropertyService.GetProperties(
            "ITEM",
            entities.ToIds,
            "FileLinkState".ToPropertyDefinition.Id.ToSingleArray).ToList()

        ' Entities are matched by EntityIterationId, the same key the style and tooltip lookups
        ' compare, so the colour applies wherever that iteration is shown.
        propInsts.Where(Function(x) x.Val = 0).ToList().ForEach(Sub(x)
                                                                    Dim entity = entities.First(Function(x2) x.EntityId = x2.EntityIterationId)

                                                                    Configuration.RowColors.Add(entity, Drawing.Color.LightPink)
                                                                    Configuration.CellOrRowToolTips.Add(
                                                                        New CellOrRowToolTip(entity,
                                                                                             "Item may need update to correctly reflect current attachment status, file link state is out of date"))

                                                                End Sub)

    End Sub

#Region "Cell- and RowStyleHandler"
    ''' <summary>
    ''' Matches by EntityIterationId rather than by dictionary key equality, so a different IEntity
    ''' instance for the same iteration still matches; if several keys match, the last one in
    ''' enumeration order sets the colour.
    ''' </summary>
    Public Sub SetEntityControlRowBackColor(ent As IEntity, style As Style, rowColors As Dictionary(Of IEntity, Drawing.Color))
        For Each keyValuePair As KeyValuePair(Of IEntity, Drawing.Color) In rowColors
            If keyValuePair.Key.EntityIterationId = ent.EntityIterationId Then
                style.BackColor = keyValuePair.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' A cell is coloured when entity and property system name match and the entry either has no
    ''' value or its value equals the cell's value; because the loop does not stop, a later matching
    ''' entry overrides an earlier one.
    ''' </summary>
    Public Sub SetEntityControlCellBackColor(ent As IEntity, style As Style, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, propertyValue As Object, cellColors As List(Of CellColor))
        For Each cellColor In cellColors
            If cellColor.Entity.EntityIterationId = ent.EntityIterationId AndAlso cellColor.PropertyDefinition.SystemName = propDef.SystemName Then
                If cellColor.PropertyValue Is Nothing OrElse propertyValue = cellColor.PropertyValue Then
                    style.BackColor = cellColor.Color
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the value of the first key with the same EntityIterationId, otherwise an empty
    ''' string; only ent and toolTips affect the result.
    ''' </summary>
    Public Function SetEntityControlRowTooltip(ent As IEntity, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, propertyValue As Object, currentToolTip As String, toolTips As Dictionary(Of IEntity, String)) As String
        For Each keyValuePair As KeyValuePair(Of IEntity, String) In toolTips
            If keyValuePair.Key.EntityIterationId = ent.EntityIterationId Then
                Return keyValuePair.Value
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' The first matching entry wins. An entry without a PropertyDefinition applies to every cell
    ''' of the row, and one without a PropertyValue applies to any value; for example, the entries
    ''' added for out-of-date file link states show the same text on each cell of that row.
    ''' </summary>
    Public Function SetEntityControlTooltip(ent As IEntity, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, propertyValue As Object, currentToolTip As String, cellToolTips As List(Of CellOrRowToolTip)) As String
        For Each cellOrRowToolTip In cellToolTips
            If (cellOrRowToolTip.Entity.EntityIterationId = ent.EntityIterationId) Then
                If (cellOrRowToolTip.PropertyDefinition Is Nothing OrElse cellOrRowToolTip.PropertyDefinition.SystemName = propDef.SystemName) Then
                    If (cellOrRowToolTip.PropertyValue Is Nothing OrElse propertyValue = cellOrRowToolTip.PropertyValue) Then
                        Return cellOrRowToolTip.Tooltip
                    End If

                End If
            End If

        Next

        Return String.Empty
    End Function
#End Region


#Region "ContextMenus"

    ''' <summary>
    ''' Builds a throwaway configuration with a random GUID name and only these three flags set,
    ''' then delegates; every other option keeps the configuration's defaults.
    ''' </summary>
    Public Sub AddEntityControlContextMenus(
                getContextSender As Object,
                getContextMenuArguments As GetContextMenuArgs,
                openEntity As Boolean,
                downloadEntity As Boolean,
                copyEntity As Boolean,
                selectedEntities As IEnumerable(Of IEntity))
        Dim config = New VaultBrowserConfiguration(Guid.NewGuid().ToString) With {
            .OpenEntity = openEntity,
            .DownloadEntity = downloadEntity,
            .CopyEntity = copyEntity
        }

        AddEntityControlContextMenus(getContextSender, getContextMenuArguments, config, selectedEntities)

    End Sub


    ''' <summary>
    ''' Called each time a context menu is requested, so all items are rebuilt for the current
    ''' selection. File actions appear only when every selected entity is of class FILE; since All
    ''' is true for an empty sequence, an empty selection still gets them, and the Open and Download
    ''' handlers guard with Any.
    ''' </summary>
    Public Sub AddEntityControlContextMenus(
                getContextSender As Object,
                getContextMenuArguments As GetContextMenuArgs,
                config As VaultBrowserConfiguration,
                selectedEntities As IEnumerable(Of IEntity))


        If (selectedEntities.All(Function(ent) ent.EntityClass.ServerId = "FILE")) Then

            If config.OpenEntity Then

                Dim openFileMenuItem As New MenuItem("Open")
                openFileMenuItem.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                                 ' Only the first selected entity is opened, and only
                                                 ' when it is a FileIteration.
                                                 If (selectedEntities IsNot Nothing AndAlso selectedEntities.Any() AndAlso TypeOf (selectedEntities.First()) Is FileIteration) Then
                                                     VaultService.AcquireEntitiesInteractive(selectedEntities.First(), IntPtr.Zero, "")
                                                 End If
                                             End Sub
                getContextMenuArguments.AddMenu(openFileMenuItem)
            End If

            If config.DownloadEntity Then

                Dim downloadMenuItem As New MenuItem("Download")
                downloadMenuItem.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                                 ' Download checks just the first entity's type, then
                                                 ' passes the whole selection.
                                                 If (selectedEntities IsNot Nothing AndAlso selectedEntities.Any() AndAlso TypeOf (selectedEntities.First()) Is FileIteration) Then
                                                     VaultService.AcquireFilesProgress(selectedEntities, IntPtr.Zero, "Download")
                                                 End If
                                             End Sub
                getContextMenuArguments.AddMenu(downloadMenuItem)
            End If

            If config.DeleteEntity Then

                Dim deleteMenuItem As New MenuItem("Delete")
                deleteMenuItem.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                               VaultService.DeleteEntitiesUnconditionally(selectedEntities)
                                           End Sub
                getContextMenuArguments.AddMenu(deleteMenuItem)
            End If

            If config.CopyEntity Then

                Dim copyEntityTempMenuItem As New MenuItem("Copy")
                copyEntityTempMenuItem.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                                       VaultService.DownloadFilesToTempAndAddToClipboard(selectedEntities)
                                                   End Sub
                getContextMenuArguments.AddMenu(copyEntityTempMenuItem)
            End If
        End If

        ' A job container is shown when it is active and every selected entity's class appears
        ' among its checked classes. Each active job queuer becomes an item, either nested under a
        ' parent item named after the container or added directly to the menu.
        If config.JobQueuerMenuContainers IsNot Nothing AndAlso config.JobQueuerMenuContainers.Any Then
            For Each container As JobQueuerMenuContainer In config.JobQueuerMenuContainers
                If container.IsActive AndAlso selectedEntities.All(Function(ent) container.EntityClasses.Any(Function(x) x.ClassIdChecked AndAlso x.ClassId = ent.EntityClass.ServerId)) Then
                    Dim parentMenuItem As New MenuItem(container.Name)
                    For Each jobQueuer As JobQueuerBase In container.JobQueuers
                        If jobQueuer.IsActive Then
                            ' Icons are converted to 16x16 images for the menu.
                            Dim item As New MenuItem(jobQueuer.DisplayName, jobQueuer.Icon.ToImage(16, 16), Nothing)
                            item.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)

                                                 ' Jobs are queued for the whole selection first;
                                                 ' then each selected ITEM entity's latest files are
                                                 ' queued with that item's EntityIterationId as the
                                                 ' fourth argument.
                                                 VaultService.QueueJobs(selectedEntities, jobQueuer.Jobs, Nothing, -1L, -1L, -1L, -1L, VaultService.Connection.UserName)

                                                 'Apply Job Chaining
                                                 Dim fileEntities = selectedEntities.Where(Function(x) x.EntityClass.ServerId = "ITEM").ToArray()

                                                 'GetFilesOfItem
                                                 If (fileEntities.Any()) Then

                                                     For Each itemEntity In fileEntities
                                                         Dim latestFiles = VaultService.GetItemLatestFiles(itemEntity.ToSingleArray())
                                                         VaultService.QueueJobs(CType(latestFiles, IEnumerable(Of IEntity)), jobQueuer.Jobs, Nothing,
                                                                                    itemEntity.EntityIterationId, -1L, -1L, -1L, VaultService.Connection.UserName)
                                                     Next

                                                 End If
                                             End Sub
                            ' The container's DeployAsPulldownMenu flag decides whether an item is
                            ' nested under the parent or added at top level.
                            If container.DeployAsPulldownMenu Then
                                parentMenuItem.SubMenuItems.Add(item)
                            Else
                                getContextMenuArguments.AddMenu(item)
                            End If

                        End If
                    Next

                    ' The parent item is added only in pulldown mode, after all its sub-items have
                    ' been collected.
                    If container.DeployAsPulldownMenu Then
                        getContextMenuArguments.AddMenu(parentMenuItem)
                    End If
                End If
            Next

        End If

        ' Attachment collector containers follow the same rules as job containers: active state,
        ' checked class for every selected entity, and pulldown or flat placement.
        If config.AttachmentCollectorMenuContainers IsNot Nothing AndAlso config.AttachmentCollectorMenuContainers.Any Then
            For Each attachmentMenuContainer In config.AttachmentCollectorMenuContainers

                If attachmentMenuContainer.IsActive AndAlso
                   selectedEntities.All(Function(ent) attachmentMenuContainer.EntityClasses.Any(Function(x) x.ClassIdChecked AndAlso x.ClassId = ent.EntityClass.ServerId)) Then

                    Dim parentMenuItem As New MenuItem(attachmentMenuContainer.Name)
                    For Each attachmentCollector As AttachmentCollectorBase In attachmentMenuContainer.AttachmentCollectors

                        If attachmentCollector.IsActive Then
                            Dim item As New MenuItem(attachmentCollector.DisplayName, attachmentCollector.Icon.ToImage(16, 16), Nothing)
                            item.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                                 VaultService.CollectAttachments(selectedEntities, attachmentCollector, True, True)
                                             End Sub

                            If attachmentMenuContainer.DeployAsPulldownMenu Then
                                parentMenuItem.SubMenuItems.Add(item)
                            Else
                                getContextMenuArguments.AddMenu(item)
                            End If
                        End If
                    Next

                    If attachmentMenuContainer.DeployAsPulldownMenu Then
                        getContextMenuArguments.AddMenu(parentMenuItem)
                    End If
                End If

            Next

        End If

        ' Only the first selected entity's name is copied, even when several are selected.
        If config.CopyEntityName Then
            Dim addCopyEntityNameMenuItem As New MenuItem("Copy name")
            addCopyEntityNameMenuItem.OnExecute = Sub(sender As MenuItem, state As MenuItem.MenuItemState)
                                                      If selectedEntities.Any Then
                                                          Dim ent As IEntity = selectedEntities.FirstOrDefault
                                                          Clipboard.SetText(ent?.EntityName)
                                                      End If
                                                  End Sub
            getContextMenuArguments.AddMenu(addCopyEntityNameMenuItem)

        End If

    End Sub

#End Region


#Region "Drag and Drop"
    ''' <summary>
    ''' When any selected entity has class Id FILE, downloads all selected FileIterations with a
    ''' progress dialog owned by this control's window and offers their working-folder paths as a
    ''' file drop list. A cancelled download or a selection without files returns an empty
    ''' DataObject with DragDropEffects.None, so nothing can be dropped.
    ''' </summary>
    Private Function DragFiles(ent As IEntity, propDef As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, entityName As String) As DragDropSourceArgs
        Dim dataObject As DataObject = Nothing
        If (Me.NavigationModel.SelectedContent.Any(Function(sc) sc.EntityClass.Id = "FILE")) Then

            Dim fileList As New Specialized.StringCollection()
            Dim filename As String

            ' The whole selection is fetched before the drag starts, so a large selection delays
            ' the drag until the download finishes.
            If (VaultService.AcquireFilesProgress(Me.NavigationModel.SelectedContent.OfType(Of FileIteration)(), Me.Handle, "Download").IsCancelled) Then
                Return New DragDropSourceArgs(New DataObject, DragDropEffects.None)
            Else
                For Each file As FileIteration In Me.NavigationModel.SelectedContent.OfType(Of FileIteration)()
                    ' Paths are built from the working folder, so the drop target receives the
                    ' local file locations rather than Vault entities.
                    filename = VaultService.Connection.WorkingFoldersManager.GetPathOfFileInWorkingFolder(file).FullPath
                    fileList.Add(filename)
                Next


                ' File(s) ablegen
                If (fileList.Count > 0) Then
                    dataObject = New DataObject()
                    dataObject.SetFileDropList(fileList)
                End If
            End If
        Else
            'Die Datei kann NICHT aus dem Vault gezogen werden
            Return New DragDropSourceArgs(New DataObject, DragDropEffects.None)
        End If

        Return New DragDropSourceArgs(dataObject, DragDropEffects.Copy Or DragDropEffects.Link)

    End Function

#End Region

End Class
End Namespace
