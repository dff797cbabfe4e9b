' Item-specific view model for the attachment manager control. The first read of VaultBrowser
' builds the Vault browser: it sets up columns and multi-select, adds the attachment-state
' property provider and one hot cell handler per attachment type, places the browser in the
' Windows Forms host and subscribes to its content changes. The attachment-state provider is also
' created lazily, and the same cached instance is returned to every caller, including the browser
' configuration. Loading entities first marks out-of-date file links on the browser, then defers
' to the base class with the same arguments.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
''' <summary>
''' Manage attachments item control view model.
''' </summary>
Public Class ManageAttachmentsItemControlViewModel
    Inherits ManageAttachmentsControlViewModelBase

    Private Property _propertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
    ''' <summary>
    ''' Created on first read and cached, so the provider added to the browser configuration is the
    ''' same object that later reads return.
    ''' </summary>
    Public Overrides ReadOnly Property PropertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
        Get
            If _propertyContentProviderAttachmentState Is Nothing Then
                _propertyContentProviderAttachmentState = New PropertyExtensionProviderAttachmentStateItem()
            End If

            Return _propertyContentProviderAttachmentState
        End Get
    End Property

    ''' <summary>
    ''' Reference to the vault browser control.
    ''' </summary>
    Private Property _vaultBrowser As VaultBrowserControl
    ''' <summary>
    ''' The first read builds, configures, hosts and wires the browser, and later reads return the
    ''' cached control. Reading this property therefore fills HotCellHandlersAttachmentState and
    ''' sets VaultBrowserWindowsFormsHost.Child, and it does so only on that first read.
    ''' </summary>
    Public Overrides ReadOnly Property VaultBrowser As VaultBrowserControl
        Get
            If _vaultBrowser Is Nothing Then
                ' Column tokens, each paired with a flag, handed to the configuration in this
                ' order; Name appears twice, once with each flag value.
                Dim headerTokens = New List(Of KeyValuePair(Of String, Boolean)) From {
                    New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                    New KeyValuePair(Of String, Boolean)("Name", False),
                    New KeyValuePair(Of String, Boolean)("State", False),
                    New KeyValuePair(Of String, Boolean)("Revision", False),
                    New KeyValuePair(Of String, Boolean)("Title(Item,CO)", False),
                    New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
                    New KeyValuePair(Of String, Boolean)("Name", True)
                }

                ' Create config for vault browser.
                Dim config As New VaultBrowserConfiguration("Fenlatra.AttachmentManagerItem", headerTokens) With {
                    .MultiSelect = True
                }

                ' Create hot cell handlers but hide them so they can be used on programmatically load
                ' files.
                config.PropertyExtensionProviders.Add(PropertyContentProviderAttachmentState)
                ' One handler per attachment type, keyed by the type's ToString text; each
                ' instance is both registered with the configuration and kept in
                ' HotCellHandlersAttachmentState, so it can be reached later without going through
                ' the browser.
                For Each currentAttachmentType In Iterators.AttachmentTypes
                    Dim cellHandler = New HotCellHandlerAttachmentStateItem()
                    config.HotCellHandlers.Add(New HotCellHandler(currentAttachmentType.ToString(), cellHandler))
                    HotCellHandlersAttachmentState.Add(cellHandler)
                Next

                ' Create and store vault browser control.
                _vaultBrowser = New VaultBrowserControl(config)
                _vaultBrowser.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.SingleTree
                _vaultBrowser.Dock = DockStyle.Fill

                ' Assign to host control.
                VaultBrowserWindowsFormsHost.Child = _vaultBrowser

                ' Finally register handler.
                AddHandler _vaultBrowser.ContentChanged, AddressOf ContentChanged
            End If

            Return _vaultBrowser
        End Get
    End Property

    ''' <summary>
    ''' Attachment manager control.
    ''' </summary>
    ''' <param name="mainControl">main attachment manager control.</param>
    Public Sub New(mainControl As ManageAttachmentsItemControl)
        MyBase.New(mainControl)
    End Sub

    ''' <summary>
    ''' Reading VaultBrowser here creates the browser if it does not exist yet, so the out-of-date
    ''' marking always has a control to work on before the base load runs.
    ''' </summary>
    Public Overrides Sub LoadEntities(selectedEntities As IEnumerable(Of IEntity), validateState As Boolean, validateRevision As Boolean)
        VaultBrowser.SetItemBackGroundColorToRedIfFileLinkStateIsOutOfDate(selectedEntities)

        MyBase.LoadEntities(selectedEntities, validateState, validateRevision)
    End Sub
End Class
End Namespace
