' Describes how a Vault tree control is set up: columns, expansion depth, direction, version
' gathering, allowed entity actions, and per-entity colours, tooltips and tags. The constructors
' read the connection and property definitions from the VaultService singleton, pass them to the
' base Configuration and build Columns from ordered name/flag pairs. The overload that takes
' reverse chains through the default-column one.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultTreeControl
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Vault.Services
Imports System.Xml.Serialization
Imports System.Drawing

Namespace Models.Controls.VaultTree
    Public Class VaultTreeConfiguration
        Inherits Configuration

#Region "Properties"

        Public Property Columns As New List(Of Column)
        Public Property Id As String = "CustomControl"
        Public Property Extensions As String = String.Empty
        Public Property Reverse As Boolean = False
        Public Property InitialLevelsToExpand As Integer = 0
        Public Property MultiSelect As Boolean = False
        Public Property OpenEntity As Boolean = False
        Public Property CopyEntity As Boolean = False
        Public Property DownloadEntity As Boolean = False
        Public Property DragSource As Boolean = False
        ''' <summary>
        ''' Assigning Nothing leaves the type's default value until a caller picks an option.
        ''' </summary>
        Public Property VersionGathering As VersionGatheringOption = Nothing

        <XmlIgnore>
        Public Property PropertyExtensionProviders As New List(Of IPropertyExtensionProvider)

        <XmlIgnore>
        Public Property RowColors As New Dictionary(Of IEntity, Color)

        <XmlIgnore>
        Public Property ToolTips As New Dictionary(Of IEntity, String)

        <XmlIgnore>
        Public Property Tags As New Dictionary(Of IEntity, Object)

#End Region

#Region "Constructor"

        Sub New(id As String, columns As List(Of KeyValuePair(Of String, Boolean)))
            ' Both VaultService values must be available at this point, because they are read
            ' before the Id or any column is set.
            MyBase.New(VaultService.Instance.Connection, id, VaultService.Instance.PropertyDefinitionsVdf)
            Me.Id = id

            ' A Nothing list leaves the initialized Columns empty. Otherwise entries are added in
            ' list order, repeated names included.
            If columns IsNot Nothing Then
                columns.ForEach(
                    Sub(c)
                        Me.Columns.Add(New Column(c.Key, c.Value))
                    End Sub)
            End If

        End Sub

        ''' <summary>
        ''' The defaults have no EntityIcon: Name, State, Comment and Thumbnail with False, then
        ''' Name again with True.
        ''' </summary>
        Sub New(id As String)
            Me.New(id, New KeyValuePair(Of String, Boolean)() {
                   New KeyValuePair(Of String, Boolean)("Name", False),
                   New KeyValuePair(Of String, Boolean)("State", False),
                   New KeyValuePair(Of String, Boolean)("Comment", False),
                   New KeyValuePair(Of String, Boolean)("Thumbnail", False),
                   New KeyValuePair(Of String, Boolean)("Name", True)}.ToList)

        End Sub

        ''' <summary>
        ''' The default-column constructor runs first, so Reverse is set last and replaces its False
        ''' initializer.
        ''' </summary>
        Sub New(id As String, reverse As Boolean)
            Me.New(id)
            Me.Reverse = reverse

        End Sub

#End Region

    End Class
End Namespace
