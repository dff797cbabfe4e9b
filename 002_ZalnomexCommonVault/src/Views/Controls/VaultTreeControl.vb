' Extends the Vault SDK tree control to show a given set of entities as top-level nodes. The
' constructor copies property providers and columns from a VaultTreeConfiguration and applies its
' behaviour options. It can also install a drag handler. It then builds a VaultTreeModel over the
' control and sets it as the data source before refreshing. Dragging selected files first
' downloads them through the shared VaultService and hands their working-folder paths to a file
' drop operation. Any failure during setup is reported with ShowError rather than thrown.
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Vault.Models.Controls.VaultTree
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Extension.Services
Imports Zalnomex.Common.Vault.Utils

Namespace Views.Controls
Public Class VaultTreeControl
    Inherits Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultTreeControl
    Public Property VaultService() As VaultService
    Public Property NavigationModel As VaultTreeModel
    Public Property TopNodes() As IEnumerable(Of IVaultTreeNodeData)
    Public Property Configuration() As VaultTreeConfiguration
    Public ExtensionService As ExtensionService

    ''' <summary>
    ''' Accepts Vault items by converting them with ToItemRevisions and reusing the entity
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal ents As IEnumerable(Of Item), config As VaultTreeConfiguration)
        Me.New(ents.ToItemRevisions(), config)
    End Sub

    Public Sub New(ByVal ents As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity), config As VaultTreeConfiguration)

        ' Shared service instance, which the drag handler uses for downloading and for
        ' working-folder lookups.
        Me.VaultService = VaultService.Instance

        Try

            ' Each entity becomes a root node with no parent.
            Me.TopNodes = ents.Select(Function(n) New VaultTreeNode(Nothing, n)).ToArray()

            Me.Configuration = config

            ' Configuration
            config.PropertyExtensionProviders.ForEach(Sub(provider As IPropertyExtensionProvider)
                                                          Me.Configuration.AddPropertyExtensionProvider(provider)
                                                      End Sub)

            config.Columns.ForEach(Sub(column As Models.Column)
                                       ' Columns flagged SortBy are registered only as initial
                                       ' sort criteria, not as initial columns, and all others
                                       ' become initial columns.
                                       If Not column.SortBy Then Me.Configuration.AddInitialColumn(column.Name) Else Me.Configuration.AddInitialSortCriteria(column.Name, True)
                                   End Sub)

            ' Options
            Me.OptionsBehavior.InitialLevelsToExpand = config.InitialLevelsToExpand
            Me.OptionsBehavior.MultiSelect = config.MultiSelect
            Me.OptionsBehavior.IsDragSource = config.DragSource

            ' Dragsource Handling
            If config.DragSource Then
                ' Returns True once it has started a file drag, and False when nothing of class
                ' FILE is selected or the download is cancelled.
                Me.OptionsCustomizations.CustomizeClipboardDataHandler = Function(obj, ents2)
                                                                             If Me.SelectedEntities.Any(Function(sc) sc.EntityClass.Id = "FILE") Then

                                                                                 Dim data = New System.Windows.Forms.DataObject()
                                                                                 Dim fileList = New Specialized.StringCollection()

                                                                                 ' Im Sinne der UPS vorher runterladen. Das Copy dauert sonst ewig.
                                                                                 Dim downloadResult = VaultService.AcquireFilesProgress(Me.SelectedEntities.OfType(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)(), Me.Handle, "Download")

                                                                                 ' Files are fetched into the working folder before
                                                                                 ' dragging, so the drop list points at existing
                                                                                 ' local copies, and cancelling the progress dialog
                                                                                 ' ends the drag.
                                                                                 If downloadResult.IsCancelled Then Return False

                                                                                 ' Only FileIteration entities are collected, so
                                                                                 ' other entity types in a mixed selection are not
                                                                                 ' dragged.
                                                                                 For Each fileIteration In Me.SelectedEntities.OfType(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)()
                                                                                     Dim localPath = VaultService.Connection.WorkingFoldersManager.GetPathOfFileInWorkingFolder(fileIteration).FullPath
                                                                                     fileList.Add(localPath)
                                                                                 Next

                                                                                 ' Skips the drag when no path was collected.
                                                                                 If fileList.Count > 0 Then

                                                                                     data.SetFileDropList(fileList)
                                                                                     ' Copy lets the target copy the working-folder
                                                                                     ' file; Link hands it a reference instead.
                                                                                     Me.DoDragDrop(data, System.Windows.Forms.DragDropEffects.Copy Or System.Windows.Forms.DragDropEffects.Link)

                                                                                 End If

                                                                                 Return True

                                                                             End If

                                                                             Return False
                                                                         End Function
            End If

            ' NavigationModel
            Me.NavigationModel = New VaultTreeModel(Me)

            ' Datenquelle setzen
            Me.SetDataSource(config, NavigationModel, True)

            ' Daten anzeigen
            Me.Refresh()

        Catch ex As Exception
            ' The exception is shown to the user and swallowed, so the control can finish
            ' construction only partly configured.
            ShowError(ex, Me.ProductName)
        End Try

    End Sub


End Class

End Namespace
