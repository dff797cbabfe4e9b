' Describes how a Vault browser control is set up: its columns, which entity actions are enabled,
' its job and attachment menus, its messages and its per-entity styling. The constructors read the
' connection and property definitions from the VaultService singleton and pass them to the base
' Configuration. They then fill Columns from ordered name/flag pairs. Plain settings can be
' written by XmlSerializer. Runtime hooks and entity-keyed maps are marked XmlIgnore, so they must
' be filled in code after creation.
Imports System.Xml.Serialization
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports System.Drawing

Namespace Models.Controls.VaultBrowser
    Public Class VaultBrowserConfiguration
        Inherits Configuration

#Region "Properties"

        Public Property Columns As New List(Of Column)
        Public Property Id As String = "CustomControl"
        Public Property Extensions As String = String.Empty
        Public Property [MultiSelect] As Boolean = False
        Public Property OpenEntity As Boolean = False
        Public Property CopyEntity As Boolean = False
        Public Property CopyEntityName As Boolean = False
        Public Property DeleteEntity As Boolean = False
        Public Property DownloadEntity As Boolean = False
        ''' <summary>
        ''' There is no initializer, so this and AttachmentCollectorMenuContainers stay Nothing
        ''' until they are assigned, unlike the list and dictionary properties.
        ''' </summary>
        Public Property JobQueuerMenuContainers As IEnumerable(Of JobQueuerMenuContainer)
        Public Property AttachmentCollectorMenuContainers As IEnumerable(Of AttachmentCollectorMenuContainer)
        Public Property DragSource As Boolean = False
        Public Property EnableContentLoading As Boolean = True
        Public Property EnableNavigationPathLoading As Boolean = True
        Public Property EmptyGridMessage As String = "There are no items to show in this view."
        Public Property LoadingMessage As String = String.Empty

        ''' <summary>
        ''' Kept out of XML serialization because it holds interface instances supplied at runtime.
        ''' </summary>
        <XmlIgnore>
        Public Property PropertyExtensionProviders As New List(Of IPropertyExtensionProvider)

        '<HotCellHandling/> is only working for a MasterDetailGrid
        '<HotCellHandling/>.OnLeftClick gets fired when clicking on a cell.
        '<HotCellHandling/>.IsHot should return True if cell should be clickable (hand and tooltip)
        '<HotCellHandling/>.IsHot should evaluate parameter.Cell.Column.Name to decide if the indicator should be visible
        '<HotCellHandling/>.IsHot should evaluate parameter.Entity to decide if the indicator should be visible
        <XmlIgnore>
        Public Property RowColors As New Dictionary(Of IEntity, Color)

        ''' <summary>
        ''' This list and the ones below are runtime-only and start empty, so each new instance
        ''' begins with no cell styling, hot cells or tooltips.
        ''' </summary>
        <XmlIgnore>
        Public Property CellColors As New List(Of CellColor)

        <XmlIgnore>
        Public Property HotCellHandlers As New List(Of HotCellHandler)

        <XmlIgnore>
        Public Property CellOrRowToolTips As New List(Of CellOrRowToolTip)

        ''' <summary>
        ''' Holds any object per entity, and lookups rely on how the IEntity keys compare for
        ''' equality.
        ''' </summary>
        <XmlIgnore>
        Public Property Tags As New Dictionary(Of IEntity, Object)

#End Region

#Region "Constructor"

        Sub New(id As String, columns As List(Of KeyValuePair(Of String, Boolean)))
            ' VaultService.Instance must already hold a connection and property definitions,
            ' because both are read here before any property is set.
            MyBase.New(VaultService.Instance.Connection, id, VaultService.Instance.PropertyDefinitionsVdf)
            Me.Id = id

            ' Property initializers run right after MyBase.New, so Columns is already an empty
            ' list. A Nothing argument leaves it empty. Otherwise each pair becomes a Column in
            ' list order, and duplicates are kept.
            If columns IsNot Nothing Then
                columns.ForEach(
                    Sub(c)
                        Me.Columns.Add(New Column(c.Key, c.Value))
                    End Sub)
            End If

        End Sub

        ''' <summary>
        ''' The default layout passes EntityIcon, Name, State, Comment and Thumbnail with False,
        ''' then Name again with True. The Name key therefore gives two Column entries that differ
        ''' only in the flag.
        ''' </summary>
        Sub New(id As String)
            Me.New(id, New KeyValuePair(Of String, Boolean)() {
                   New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                   New KeyValuePair(Of String, Boolean)("Name", False),
                   New KeyValuePair(Of String, Boolean)("State", False),
                   New KeyValuePair(Of String, Boolean)("Comment", False),
                   New KeyValuePair(Of String, Boolean)("Thumbnail", False),
                   New KeyValuePair(Of String, Boolean)("Name", True)}.ToList)

        End Sub

#End Region

    End Class
End Namespace
