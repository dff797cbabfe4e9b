' Collects the fixed strings the iTools extension uses to label and identify its commands, tabs
' and project site, along with the configuration names of data card controls, columns and tabs, a
' change comment and an Inventor command. Nothing runs here; other code reads these compile-time
' constants. Each command or tab is a pair: a Name constant holds the text users see, and an Id
' constant starting with "iTools." identifies it. Several labels repeat across the file and item
' variants, so only the Id tells those apart.
Namespace Constants

	Public Class CommandNames
		Public Const ManageiToolsConfigurationCommandName As String = "iTools configuration"
		Public Const ManageiToolsConfigurationCommandId As String = "iTools.ManageiToolsConfigurationCommandId"

		Public Const AboutCommandName As String = "About iTools"
		Public Const AboutCommandId As String = "iTools.AboutCommandId"

		Public Const QuickNewFileCommandName As String = "New file"
		Public Const QuickNewFileCommandId As String = "iTools.QuickNewFileCommandId"

		Public Const QuickNewFolderCommandName As String = "New folder"
		Public Const QuickNewFolderCommandId As String = "iTools.QuickNewFolderCommandId"

		''' <summary>
		''' These three command pairs are Friend rather than Public, so only code inside this
		''' assembly can see them.
		''' </summary>
		Friend Const ReserveNumbersCommandName As String = "Reserve numbers"
		Friend Const ReserveNumbersCommandId As String = "iTools.ReserveNumbersCommandId"

		Friend Const ManageWorkfolderCommandName As String = "Manage workfolder"
		Friend Const ManageWorkfolderCommandId As String = "iTools.ManageWorkfolderCommandId"

		Friend Const ReplicatefolderCommandName As String = "Replicate folder(s) to work folder"
		Friend Const ReplicatefolderCommandId As String = "iTools.ReplicatefolderCommandId"

		''' <summary>
		''' Both filter tabs show the same label, and only the File and Item Ids keep them apart.
		''' </summary>
		Public Const FileFiltersTabName As String = "Uses Filter"
		Public Const FileFiltersTabId As String = "iTools.FileUsesFilterTabId"

		Public Const ItemFiltersTabName As String = "Uses Filter"
		Public Const ItemFiltersTabId As String = "iTools.ItemUsesFilterTabId"

		''' <summary>
		''' The attachment command and tab pairs below also share labels between file and item and
		''' differ only by Id.
		''' </summary>
		Public Const ManageAttachmentsFileCommandName As String = "Manage attachments"
		Public Const ManageAttachmentsFileCommandId As String = "iTools.AttachmentsFileCommandId"

		Public Const ManageAttachmentsItemCommandName As String = "Manage attachments"
		Public Const ManageAttachmentsItemCommandId As String = "iTools.AttachmentsItemCommandId"

		Public Const FileAttachmentTabName As String = "Attachments"
		Public Const FileAttachmentTabId As String = "iTools.FileAttachmentTabId"

		Public Const ItemAttachmentTabName As String = "Attachments"
		Public Const ItemAttachmentTabId As String = "iTools.ItemAttachmentTabId"

		Public Const UsesWhereUsedFileTabName As String = "Uses | Where Used"
		Public Const UsesWhereUsedFileTabId As String = "iTools.FileUsesWhereUsedTabId"

		Public Const UsesWhereUsedItemTabName As String = "Uses | Where Used"
		Public Const UsesWhereUsedItemTabId As String = "iTools.ItemUsesWhereUsedTabId"

		Public Const QuickProjectSiteName As String = "New project"
		Public Const QuickProjectSiteId As String = "iTools.QuickProjectSiteId"

		Public Const AddFromDiscCommandName As String = "Add from disc"
		Public Const AddFromDiscCommandId As String = "iTools.AddFromDiscCommandId"

		Public Const AttachFromDiscCommandName As String = "Attach from disc"
		Public Const AttachFromDiscCommandId As String = "iTools.AttachFromDiscCommandId"

		''' <summary>
		''' The command and the tab both read "Linked to" but have separate Ids.
		''' </summary>
		Public Const LinkedToCommandName As String = "Linked to"
		Public Const LinkedToCommandId As String = "iTools.LinkedToCommandId"
		Public Const LinkedToTabName As String = "Linked to"
		Public Const LinkedToTabId As String = "iTools.LinkedToTabId"
	End Class

	''' <summary>
	''' Each value is spelled exactly like its constant's name.
	''' </summary>
	Public Class DataCardPropertyConfigurationNames
		Public Const VaultTexBox As String = "VaultTexBox"
		Public Const VaultComboBox As String = "VaultComboBox"
		Public Const VaultImage As String = "VaultImage"
		Public Const VaultDatePicker As String = "VaultDatePicker"
		Public Const VaultCheckBox As String = "VaultCheckBox"
	End Class

	Public Class DataCardColmunConfigurationNames
		''' <summary>
		''' DataCardColumnGroupBox passes this value as its configuration name.
		''' </summary>
		Public Const GroupBox As String = "GroupBox"
	End Class

	Public Class DataCardTabConfigurationNames
		Public Const TabControlTab As String = "TabControlTab"

	End Class
	Public Class Comments
		Public Const PropertyFieldsUpdated As String = "Property fields updated"
	End Class
	Public Class InventorCommandNames
		Public Const EditPropertiesCommandName As String = "Edit Properties"
		Public Const EditPropertiesCommandId As String = "iTools.EditPropertiesCommandId"
	End Class
End Namespace
