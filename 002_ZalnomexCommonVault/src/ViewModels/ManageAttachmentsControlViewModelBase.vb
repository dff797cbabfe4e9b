' Base view model for attachment-management controls that shows two Vault browsers hosted in WPF
' through WindowsFormsHost. The main browser comes from the subclass, and the attachments browser
' is built lazily here. The constructor subscribes to the main browser's ContentChanged, so each
' change reloads the attachments of the first selected entity from the provider's relations
' grouped by parent master id. LoadEntities pushes the validation flags into the provider and
' every registered hot cell handler before it fills the main browser. Because the constructor
' reads the overridable VaultBrowser, a subclass must be able to build its browser before its own
' constructor body runs.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public MustInherit Class ManageAttachmentsControlViewModelBase : Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	
	''' <summary>
	''' Subclasses fill this list while building their browser, and LoadEntities later copies the
	''' validation flags into each entry.
	''' </summary>
	Public Property HotCellHandlersAttachmentState As New List(Of HotCellHandlerAttachmentStateBase)
	Public Property VaultBrowserWindowsFormsHost As New WindowsFormsHost With {.HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}
	Public Property VaultBrowserAttachmentsWindowsFormsHost As New WindowsFormsHost With {.HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}
	''' <summary>
	''' LoadAttachments looks up the relations that this provider stores, keyed by parent master id.
	''' </summary>
	Public MustOverride ReadOnly Property PropertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
	Public MustOverride ReadOnly Property VaultBrowser As VaultBrowserControl
	Public Property [Status] As String
	Public Property MainControl As Control
	Public ReadOnly Property VaultService As VaultService
		Get
			Return Vault.Services.VaultService.Instance
		End Get
	End Property
	Private Property _vaultBrowserAttachments As VaultBrowserControl
	Public Property VaultBrowserAttachments As VaultBrowserControl
		Get
			If _vaultBrowserAttachments Is Nothing Then
				Dim vaultBrowserPropertyExtensionProviders As List(Of KeyValuePair(Of String, Boolean)) = {
					New KeyValuePair(Of String, Boolean)("EntityIcon", False),
					New KeyValuePair(Of String, Boolean)("Name", False),
					New KeyValuePair(Of String, Boolean)("State", False),
					New KeyValuePair(Of String, Boolean)("Revision", False),
					New KeyValuePair(Of String, Boolean)("CheckInDate", False),
					New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
					New KeyValuePair(Of String, Boolean)("Name", True)}.ToList()
				Dim vaultBrowserConfiguration = New VaultBrowserConfiguration("Fenlatra.AttachmentManagerAttachments", vaultBrowserPropertyExtensionProviders)
				
				_vaultBrowserAttachments = New VaultBrowserControl(vaultBrowserConfiguration)
				_vaultBrowserAttachments.OptionsBehavior.View = VaultBrowserControl.BehaviorOptions.ViewStyle.Grid
				_vaultBrowserAttachments.Dock = System.Windows.Forms.DockStyle.Fill
						
				' Only entities of class "FILE" react to a double-click: the latest version is
				' downloaded and the first local file is opened through the shell, and nothing
				' opens if the download returns no file results.
				AddHandler _vaultBrowserAttachments.EntityDoubleClick, sub(sender, args)
					Dim entityClass As String = args.Entity.EntityClass.Id
					If entityClass = "FILE" Then
						Dim acquireFilesResults = VaultService.DownloadEntitiesLatest(args.Entity.ToSingleArray())
						If acquireFilesResults.FileResults.Any() Then
							Process.Start(acquireFilesResults.FileResults.First().LocalPath.FullPath)
						End If
					End If
				End Sub

				' Setting the host's child is what makes the WinForms browser visible inside the
				' WPF layout.
				VaultBrowserAttachmentsWindowsFormsHost.Child = _vaultBrowserAttachments
			End If

			Return _vaultBrowserAttachments
		End Get
		Set
			' Equals reads the getter, so a default attachments browser is built first if none
			' exists yet, and the host is re-parented to whichever control is assigned.
			If Equals(VaultBrowserAttachments, value) Then Return
			_vaultBrowserAttachments = value
			VaultBrowserAttachmentsWindowsFormsHost.Child = _vaultBrowserAttachments
		End Set
	End Property

	Public Sub New(mainControl As Control)
		
		Me.MainControl = mainControl
		' Every content change in the main browser, including selection changes, rebuilds the
		' attachments list.
		AddHandler VaultBrowser.ContentChanged, sub()
			LoadAttachments()
		End sub
				
	End Sub

	''' <summary>
	''' Relations and flags are set before the browser is filled, so the provider and the hot cells
	''' already hold the new state when the entities load.
	''' </summary>
	Public Overridable Sub LoadEntities(selectedEntities As IEnumerable(Of IEntity), validateState As Boolean, validateRevision As Boolean)
		PropertyContentProviderAttachmentState.LoadAttachmentRelations(selectedEntities, validateState, validateRevision)
		HotCellHandlersAttachmentState.ForEach(Sub (x)
			x.ValidateState = validateState
			x.ValidateRevision = validateRevision
		End Sub)
		VaultBrowser.LoadEntities(selectedEntities)
	End Sub

	Private Sub LoadAttachments()
		' An empty or missing selection leaves the attachments list untouched, and with several
		' entities selected only the first one's attachments are shown.
		If Not VaultBrowser.NavigationModel.SelectedContent.IsNullOrEmpty() Then
			VaultBrowserAttachments.ClearEntities()

			Dim selectedEntity As IEntity = VaultBrowser.NavigationModel.SelectedContent.First()
								
			' An entity with no entry in the grouped relations ends with an empty attachments
			' list, because the list was already cleared.
			If PropertyContentProviderAttachmentState.AttachmentRelationsGroupedByParentMasterId.ContainsKey(selectedEntity.EntityMasterId) Then
				VaultBrowserAttachments.LoadEntities(PropertyContentProviderAttachmentState.AttachmentRelationsGroupedByParentMasterId(selectedEntity.EntityMasterId).ToArray())
			End If
		End If
	End Sub

	Public Sub ContentChanged()
		' For example, 5 items with 2 selected gives "5 Object(s) (2 selected)", and a null
		' content or selection counts as 0.
		[Status] = String.Format("{0} Object(s) ({1} selected)", If(VaultBrowser.NavigationModel.Content Is Nothing, "0", CStr(VaultBrowser.NavigationModel.Content.Count)), If(VaultBrowser.NavigationModel.SelectedContent Is Nothing, 0, VaultBrowser.NavigationModel.SelectedContent.Count()))
	End Sub

End Class
End Namespace
