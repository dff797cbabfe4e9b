Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' The explorer's attachment tab: shows the attachments of the selected file or item in a
	''' vault browser.
	''' </summary>
	Public Class AttachmentTabControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		Public Property MainControl As AttachmentTabControl

		''' <summary>
		''' Shows only attachments in the same state as the selected entity.
		''' </summary>
		Public Property ValidateState As Boolean

		''' <summary>
		''' Shows only attachments of the same revision as the selected entity.
		''' </summary>
		Public Property ValidateRevision As Boolean

		Public Property VaultBrowserWindowsFormsHost As New WindowsFormsHost With {.HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}

		Private _vaultBrowser As VaultBrowserControl
		''' <summary>
		''' Built on first read; setting Nothing releases the browser (the next read builds a new one).
		''' </summary>
		Public Property VaultBrowser As VaultBrowserControl
			Get
				If _vaultBrowser Is Nothing Then
					Dim columns = {
						New KeyValuePair(Of String, Boolean)("EntityIcon", False),
						New KeyValuePair(Of String, Boolean)("Name", False),
						New KeyValuePair(Of String, Boolean)("State", False),
						New KeyValuePair(Of String, Boolean)("Revision", False),
						New KeyValuePair(Of String, Boolean)("CheckInDate", False),
						New KeyValuePair(Of String, Boolean)("Name", True)}.ToList()
					_vaultBrowser = New VaultBrowserControl(New VaultBrowserConfiguration("Fenlatra.AttachmentTab", columns))
					_vaultBrowser.Dock = System.Windows.Forms.DockStyle.Fill
					VaultBrowserWindowsFormsHost.Child = _vaultBrowser
				End If
				Return _vaultBrowser
			End Get
			Set(value As VaultBrowserControl)
				_vaultBrowser = value
				VaultBrowserWindowsFormsHost.Child = value
			End Set
		End Property
#End Region

#Region "Constructor"
		Public Sub New(mainControl As AttachmentTabControl)
			Me.MainControl = mainControl
		End Sub
#End Region

#Region "Methods"
		''' <summary>
		''' Shows the attachments of <paramref name="entity"/> that meet the condition lists (all of
		''' them when there are none) and, if asked for, have its state and revision.
		''' </summary>
		Public Sub LoadAttachments(entity As IEntity, conditionLists As IEnumerable(Of ConditionList))
			Dim vaultService = Services.VaultService.Instance
			Dim attachments As IEnumerable(Of IEntity)
			If entity.EntityClass.Id = "ITEM" Then
				attachments = vaultService.GetItemAttachments(entity.ToSingleArray())
			Else
				attachments = vaultService.GetFileAttachments(entity.ToSingleArray(), True)
			End If

			Dim shown = attachments.Where(Function(x) (conditionLists Is Nothing OrElse Not conditionLists.Any() OrElse vaultService.ValidateConditions(x, conditionLists)) AndAlso
												  (Not ValidateState OrElse vaultService.IsSameState(entity, x)) AndAlso
												  (Not ValidateRevision OrElse vaultService.IsSameRevision(entity, x))).ToList()

			VaultBrowser.ClearEntities()
			VaultBrowser.LoadEntities(shown)
		End Sub
#End Region

	End Class
End Namespace
