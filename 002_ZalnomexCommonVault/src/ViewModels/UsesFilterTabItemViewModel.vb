' A tab view model that shows a Vault selection in one of two grids, one for files and one for
' items, each hosted in its own WinForms host. LoadEntities first clears both grids and both
' attachment-relation caches. It then rejects mixed selections and switches which grid is visible.
' Item selections are loaded here; file selections go to the base class. Each grid is built on
' first read from its property, with a save key, an attachment-state provider, one hot-cell
' handler per attachment type and a logout hook that saves the grid's view state. Both grid
' getters read Configuration, which the constructor sets after the base constructor has run.
Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Forms.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Class container for using filter
    ''' </summary>
    Public Class UsesFilterTabItemViewModel
        Inherits UsesFilterTabBaseViewModel

        ''' <summary>
        ''' The item grid's host is created here, set to stretch in both directions, so
        ''' VaultBrowserItem can place its control in it when it is first built.
        ''' </summary>
        Sub New(mainControl As System.Windows.Controls.Control, configuration As Models.UsesFilterItem)
            MyBase.New(mainControl, configuration)
            Me.VaultBrowserWindowsFormsHostItem = New System.Windows.Forms.Integration.WindowsFormsHost With {
                .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch,
                .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
            }
            Me.Configuration = configuration
        End Sub

        Public Overrides Sub LoadEntities(selectedEntities As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity))
            ' Reading VaultBrowser and VaultBrowserItem below also builds any grid that does not
            ' exist yet. Both caches and both grids are reset on every call, so rows from the
            ' previous selection never stay in the grid that becomes hidden.
            Me.PropertyContentProviderAttachmentState.AttachmentRelationsGroupedByParentMasterId = Nothing
            Me.PropertyContentProviderAttachmentStateItem.AttachmentRelationsGroupedByParentMasterId = Nothing
            Me.VaultBrowser.ClearEntities()
            Me.VaultBrowserItem.ClearEntities()

            ' A null or empty selection ends here with both grids empty and the visibility flags
            ' unchanged.
            If Not selectedEntities.IsNullOrEmpty Then
                ' All entities must share one entity class id; for example, two files plus one
                ' item give two distinct ids, so the message is shown and both grids stay empty.
                If selectedEntities.Select(Function(x) x.EntityClass.ServerId).Distinct.Count <> 1 Then
                    System.Windows.MessageBox.Show("Not all entities of same type in current view, it must be either files or items, combined in same view is not supported")
                    Return
                End If

                ' An id other than ITEM or FILE changes neither the visibility flags nor the
                ' grids.
                SwitchVaultBrowserVisibility(selectedEntities.First.EntityClass.ServerId)
                Select Case selectedEntities.First.EntityClass.ServerId
                    Case "ITEM"
                        ' Attachment relations are loaded into the item provider before the grid
                        ' is filled, so the provider already holds them when the rows are added.
                        Me.VaultBrowserItem.SetItemBackGroundColorToRedIfFileLinkStateIsOutOfDate(selectedEntities)
                        ' Configuration is reached here through VB's case-insensitive name lookup.
                        Me.PropertyContentProviderAttachmentStateItem.LoadAttachmentRelations(selectedEntities, configuration.ValidateAttachmentState, configuration.ValidateAttachmentRevision)
                        Me.VaultBrowserItem.LoadEntities(selectedEntities)
                    Case "FILE"
                        MyBase.LoadEntities(selectedEntities)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Hidden, not Collapsed, keeps each grid's layout space. An unknown id keeps the previous
        ''' values.
        ''' </summary>
        Private Sub SwitchVaultBrowserVisibility(entityClassId As String)
            Select Case entityClassId
                Case "ITEM"
                    Me.ItemViewVisibility = Windows.Visibility.Visible
                    Me.FileViewVisibility = Windows.Visibility.Hidden
                Case "FILE"
                    Me.ItemViewVisibility = Windows.Visibility.Hidden
                    Me.FileViewVisibility = Windows.Visibility.Visible
            End Select
        End Sub

        Public Property Configuration As UsesFilterItem

        Public Property ItemViewVisibility As Windows.Visibility

        Public Property FileViewVisibility As Windows.Visibility

        Private Property _propertyContentProviderAttachmentState As Models.PropertyExtensionProviderAttachmentStateBase

        ''' <summary>
        ''' Built lazily as the file variant, so code in the base class that uses this property gets
        ''' the file provider.
        ''' </summary>
        Public Overrides ReadOnly Property PropertyContentProviderAttachmentState As Models.PropertyExtensionProviderAttachmentStateBase
            Get
                If Me._propertyContentProviderAttachmentState Is Nothing Then Me._propertyContentProviderAttachmentState = New PropertyExtensionProviderAttachmentStateFile
                Return Me._propertyContentProviderAttachmentState
            End Get
        End Property

        ''' <summary>
        ''' Unlike the file provider, the item provider is created when the object is constructed,
        ''' and it can never be replaced.
        ''' </summary>
        Public ReadOnly Property PropertyContentProviderAttachmentStateItem As Models.PropertyExtensionProviderAttachmentStateItem = New PropertyExtensionProviderAttachmentStateItem

        Property VaultBrowserWindowsFormsHostItem As System.Windows.Forms.Integration.WindowsFormsHost

        Private Property _vaultBrowser As VaultBrowserControl

        ''' <summary>
        ''' Set once the logout handler is added, so rebuilding the file grid after the setter
        ''' clears it does not subscribe a second handler.
        ''' </summary>
        Private _logoutSaveHandlerAdded As Boolean

        Public Overrides Property VaultBrowser As VaultBrowserControl
            Get
                If Me._vaultBrowser Is Nothing Then
                    Dim columns = New List(Of KeyValuePair(Of String, Boolean)) From {
                       New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                       New KeyValuePair(Of String, Boolean)("Name", False),
                       New KeyValuePair(Of String, Boolean)("State", False),
                       New KeyValuePair(Of String, Boolean)("Revision", False),
                       New KeyValuePair(Of String, Boolean)("CheckInDate", False),
                       New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
                       New KeyValuePair(Of String, Boolean)("Name", True)
                   }
                    ' The "File." prefix keeps this grid's saved view state separate from the item
                    ' grid's "Item." key.
                    Dim vaultBrowserConfiguration As VaultBrowserConfiguration = New VaultBrowserConfiguration($"File.{VaultBrowserSaveKey}", columns) With {
                       .CopyEntityName = True,
                       .MultiSelect = True,
                       .AttachmentCollectorMenuContainers = Me.Configuration.AttachmentCollectorMenuContainers,
                       .JobQueuerMenuContainers = Me.Configuration.JobQueuerMenuContainers
                   }
                    ' The provider is registered before the grid is created, because it goes in
                    ' through the configuration object.
                    vaultBrowserConfiguration.PropertyExtensionProviders.Add(Me.PropertyContentProviderAttachmentState)

                    ' One handler per attachment type, keyed by the type's name, each built with
                    ' the same two validation flags.
                    For Each at As AttachmentType In Iterators.AttachmentTypes
                        vaultBrowserConfiguration.HotCellHandlers.Add(New HotCellHandler(at.ToString, New HotCellHandlerAttachmentStateFile(Configuration.ValidateAttachmentState, Configuration.ValidateAttachmentRevision)))
                    Next

                    Me._vaultBrowser = New VaultBrowserControl(vaultBrowserConfiguration)
                    Me._vaultBrowser.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Table
                    Me._vaultBrowser.Dock = System.Windows.Forms.DockStyle.Fill
                    AddHandler Me._vaultBrowser.EntityDoubleClick, AddressOf Me.EntityDoubleClick

                    If Not Me._logoutSaveHandlerAdded Then
                        Me._logoutSaveHandlerAdded = True
                        ' The event handler holds only a weak reference, so the subscription does
                        ' not keep this view model alive. Once it is collected, TryGetTarget fails
                        ' and the handler does nothing.
                        Dim weakSelf As New System.WeakReference(Of UsesFilterTabItemViewModel)(Me)
                        AddHandler VaultService.OnVaultConnetionChanged,
                        Sub(sender, e, connectionState)
                            Dim self As UsesFilterTabItemViewModel = Nothing
                            ' The view state is saved only on logout, and only if the file grid
                            ' exists at that moment.
                            If connectionState = VaultConnectionChange.LogOut AndAlso weakSelf.TryGetTarget(self) AndAlso self._vaultBrowser IsNot Nothing Then
                                self._vaultBrowser.SaveViewState()
                            End If
                        End Sub
                    End If

                    ' The control goes into the host supplied by the base class, which makes it
                    ' visible in the WPF layout.
                    Me.VaultBrowserWindowsFormsHost.Child = Me._vaultBrowser

                    AddHandler Me._vaultBrowser.ContentChanged, AddressOf Me.ContentChanged
                End If

                Return Me._vaultBrowser
            End Get
            Set(value As VaultBrowserControl)
                ' Setting Nothing makes the next read build and wire a fresh control.
                Me._vaultBrowser = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors VaultBrowser for items. It shows a Title(Item,CO) column instead of CheckInDate,
        ''' uses the item provider and item hot-cell handlers, has no double-click handler, and uses
        ''' its own host and logout flag.
        ''' </summary>
        Public Property VaultBrowserItem As VaultBrowserControl
            Get
                If _vaultBrowserItem Is Nothing Then
                    Dim columns = New List(Of KeyValuePair(Of String, Boolean)) From {
                    New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                    New KeyValuePair(Of String, Boolean)("Name", False),
                    New KeyValuePair(Of String, Boolean)("State", False),
                    New KeyValuePair(Of String, Boolean)("Revision", False),
                    New KeyValuePair(Of String, Boolean)("Title(Item,CO)", False),
                    New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
                    New KeyValuePair(Of String, Boolean)("Name", True)
                }
                    Dim vaultBrowserConfiguration As VaultBrowserConfiguration = New VaultBrowserConfiguration($"Item.{VaultBrowserSaveKey}", columns) With
                {
                    .CopyEntityName = True,
                    .MultiSelect = True,
                    .AttachmentCollectorMenuContainers = Me.Configuration.AttachmentCollectorMenuContainers,
                    .JobQueuerMenuContainers = Me.Configuration.JobQueuerMenuContainers
                }

                    vaultBrowserConfiguration.PropertyExtensionProviders.Add(Me.PropertyContentProviderAttachmentStateItem)

                    For Each at As AttachmentType In Iterators.AttachmentTypes
                        vaultBrowserConfiguration.HotCellHandlers.Add(New HotCellHandler(at.ToString, New HotCellHandlerAttachmentStateItem(Configuration.ValidateAttachmentState, Configuration.ValidateAttachmentRevision)))
                    Next

                    Me._vaultBrowserItem = New VaultBrowserControl(vaultBrowserConfiguration)
                    Me._vaultBrowserItem.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Table
                    Me._vaultBrowserItem.Dock = System.Windows.Forms.DockStyle.Fill

                    If Not Me._logoutSaveHandlerItemAdded Then
                        Me._logoutSaveHandlerItemAdded = True
                        Dim weakSelf As New System.WeakReference(Of UsesFilterTabItemViewModel)(Me)
                        AddHandler VaultService.OnVaultConnetionChanged,
                        Sub(sender, e, connectionState)
                            Dim self As UsesFilterTabItemViewModel = Nothing
                            If connectionState = VaultConnectionChange.LogOut AndAlso weakSelf.TryGetTarget(self) AndAlso self._vaultBrowserItem IsNot Nothing Then
                                self._vaultBrowserItem.SaveViewState()
                            End If
                        End Sub
                    End If

                    Me.VaultBrowserWindowsFormsHostItem.Child = Me._vaultBrowserItem
                    AddHandler Me._vaultBrowserItem.ContentChanged, AddressOf Me.ContentChanged
                End If

                Return _vaultBrowserItem
            End Get
            Set(value As VaultBrowserControl)
                ' The comparison reads the getter, so a grid that was never built is built first.
                If Object.Equals(Me.VaultBrowserItem, value) Then Return
                Me._vaultBrowserItem = value
            End Set
        End Property

        Private Property _vaultBrowserItem As VaultBrowserControl

        Private _logoutSaveHandlerItemAdded As Boolean

    End Class

End Namespace
