' File-specific variant of the attachment view model. It supplies a file attachment-state provider
' and builds the main browser with multi-select, that provider as an extra column source, and one
' hot cell handler per attachment type. Each handler is also registered in the base list, so
' LoadEntities can update its validation flags.
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

Public Class ManageAttachmentsFileControlViewModel : Inherits ManageAttachmentsControlViewModelBase

	Private Property _propertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
	Public Overrides ReadOnly Property PropertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
		Get

			' The same lazily created instance is added to the browser configuration and used by
			' the base class's LoadEntities and LoadAttachments, so both see the same relations.
			If _propertyContentProviderAttachmentState Is Nothing Then
				_propertyContentProviderAttachmentState = New PropertyExtensionProviderAttachmentStateFile()
			End If

			Return _propertyContentProviderAttachmentState

		End Get
	End Property

	Private Property _vaultBrowser As VaultBrowserControl
	Public Overrides ReadOnly Property VaultBrowser As VaultBrowserControl
		Get

			If _vaultBrowser Is Nothing Then
				Dim vaultBrowserPropertyExtensionProviders As List(Of KeyValuePair(Of String, Boolean)) = {
					New KeyValuePair(Of String, Boolean)("EntityIcon", False),
					New KeyValuePair(Of String, Boolean)("Name", False),
					New KeyValuePair(Of String, Boolean)("State", False),
					New KeyValuePair(Of String, Boolean)("Revision", False),
					New KeyValuePair(Of String, Boolean)("CheckInDate", False),
					New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
					New KeyValuePair(Of String, Boolean)("Name", True)}.ToList()

				Dim vaultBrowserConfiguration = New VaultBrowserConfiguration("Fenlatra.AttachmentManagerFile", vaultBrowserPropertyExtensionProviders) With {
					.MultiSelect = True
				}

				vaultBrowserConfiguration.PropertyExtensionProviders.Add(PropertyContentProviderAttachmentState)

				' Each attachment type gets its own handler keyed by the type's name, so three
				' types give three handlers both in the configuration and in the base list. This
				' loop runs only once, because the browser is cached.
				For Each attachmentType In Iterators.AttachmentTypes
					Dim hotCellHandler As New HotCellHandlerAttachmentStateFile()
					vaultBrowserConfiguration.HotCellHandlers.Add(New HotCellHandler(attachmentType.ToString(), hotCellHandler))
					HotCellHandlersAttachmentState.Add(hotCellHandler)
				Next

				_vaultBrowser = New VaultBrowserControl(vaultBrowserConfiguration)
				_vaultBrowser.OptionsBehavior.View = VaultBrowserControl.BehaviorOptions.ViewStyle.Grid
				_vaultBrowser.Dock = System.Windows.Forms.DockStyle.Fill
				VaultBrowserWindowsFormsHost.Child = _vaultBrowser

				' Forwards to the base ContentChanged so the Status text follows the browser's
				' content and selection.
				AddHandler _vaultBrowser.ContentChanged, sub()
					ContentChanged()
				End sub

			End If

			Return _vaultBrowser

		End Get
	End Property

	Public Sub New(mainControl As ManageAttachmentsFileControl)
		MyBase.New(mainControl)
	End Sub

End Class
End Namespace
