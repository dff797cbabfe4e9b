' Maps each identifier to a command-name string. Most values equal the identifier, and the rest
' are "Group.Action" strings whose identifier is the same text with the dot removed. Casing is not
' uniform ("GotoItem" beside "GoToFolder"), so any case-sensitive comparison needs each value
' exactly as written. Blank lines only group related names and change no value. As Public Const
' members, the values are copied into compiled callers, so another assembly sees a change only
' after it is rebuilt.
Namespace Constants

    Public Class VaultExplorerCommandNames
        ''' <summary>
        ''' The first block holds single-word values with no group prefix. Print and PrintDirect are
        ''' separate strings, so a StartsWith test on "Print" would also match PrintPreview and
        ''' PrintDirect.
        ''' </summary>
        Public Const Export As String = "Export"
        Public Const PageSetup As String = "PageSetup"
        Public Const PrintPreview As String = "PrintPreview"
        Public Const Print As String = "Print"
        Public Const PrintDirect As String = "PrintDirect"
        ''' <summary>
        ''' Exit is a Visual Basic keyword, so the declaration brackets the identifier; the brackets
        ''' are not part of the value, which is the plain string "Exit".
        ''' </summary>
        Public Const [Exit] As String = "Exit"

        ''' <summary>
        ''' EditHeader, ViewHeader and GoHeader each open a blank-line block, but their values carry
        ''' no marker tying them to the names that follow, so the grouping exists only in the source
        ''' layout.
        ''' </summary>
        Public Const EditHeader As String = "EditHeader"
        Public Const Copy As String = "Copy"
        Public Const Cut As String = "Cut"
        Public Const Paste As String = "Paste"
        Public Const SelectAll As String = "SelectAll"
        ''' <summary>
        ''' Delete is distinct from ShortcutDelete ("Shortcut.Delete") and SearchDelete
        ''' ("Search.Delete"); an equality test against this value matches only the unprefixed
        ''' string.
        ''' </summary>
        Public Const Delete As String = "Delete"

        Public Const ViewHeader As String = "ViewHeader"
        Public Const NavPane As String = "NavPane"
        Public Const PreviewPane As String = "PreviewPane"
        Public Const ShortcutPane As String = "ShortcutPane"
        Public Const AutoPreview As String = "AutoPreview"
        Public Const Refresh As String = "Refresh"
        Public Const Toast As String = "Toast"
        Public Const Toolbars As String = "Toolbars"
        Public Const StatusBar As String = "StatusBar"
        Public Const CustomizeView As String = "CustomizeView"
        ''' <summary>
        ''' GroupByBox recurs as GridColumnGroupByBox and FilePropertyEditingResultsGroupByBox under
        ''' other prefixes, so the string for each context must be chosen separately.
        ''' </summary>
        Public Const GroupByBox As String = "GroupByBox"
        Public Const SelectView As String = "SelectView"
        ''' <summary>
        ''' FindPanel has a "GridColumn." twin, and Find in the next block has "ExcelGrid." and
        ''' "ItemEdit." twins.
        ''' </summary>
        Public Const FindPanel As String = "FindPanel"
        Public Const SearchHelp As String = "SearchHelp"
        ''' <summary>
        ''' The three Layout values begin with "Layout" while ViewLayout ends with it, so a
        ''' StartsWith("Layout") test picks up LayoutDetail, LayoutSmallIcon and LayoutLargeIcon but
        ''' not ViewLayout.
        ''' </summary>
        Public Const LayoutDetail As String = "LayoutDetail"
        Public Const LayoutSmallIcon As String = "LayoutSmallIcon"
        Public Const LayoutLargeIcon As String = "LayoutLargeIcon"
        Public Const ViewLayout As String = "ViewLayout"

        Public Const GoHeader As String = "GoHeader"
        Public Const Find As String = "Find"
        Public Const Customize As String = "Customize"
        ''' <summary>
        ''' ExpandAll and CollapseAll differ from TreeExpandAll ("Tree.ExpandAll") and
        ''' TreeCollapseAll only by the prefix and dot.
        ''' </summary>
        Public Const ExpandAll As String = "ExpandAll"
        Public Const CollapseAll As String = "CollapseAll"

        ''' <summary>
        ''' From here most values are dotted; removing the dot from "Shortcut.NewGroup" gives the
        ''' identifier ShortcutNewGroup.
        ''' </summary>
        Public Const ShortcutNewGroup As String = "Shortcut.NewGroup"
        Public Const ShortcutRename As String = "Shortcut.Rename"
        Public Const ShortcutDelete As String = "Shortcut.Delete"
        ''' <summary>
        ''' SearchManage through SearchRename are the only five values in the class that begin
        ''' "Search."; SearchHelp has no dot and is not among them.
        ''' </summary>
        Public Const SearchManage As String = "Search.Manage"
        Public Const SearchEdit As String = "Search.Edit"
        Public Const SearchReport As String = "Search.Report"
        Public Const SearchDelete As String = "Search.Delete"
        Public Const SearchRename As String = "Search.Rename"

        ''' <summary>
        ''' The six "ExcelGrid." values repeat SelectAll, Copy, Paste and Find from above and add
        ''' Capitalize and Replace; the unprefixed Replace further down is a separate string.
        ''' </summary>
        Public Const ExcelGridSelectAll As String = "ExcelGrid.SelectAll"
        Public Const ExcelGridCopy As String = "ExcelGrid.Copy"
        Public Const ExcelGridPaste As String = "ExcelGrid.Paste"
        Public Const ExcelGridCapitalize As String = "ExcelGrid.Capitalize"
        Public Const ExcelGridFind As String = "ExcelGrid.Find"
        Public Const ExcelGridReplace As String = "ExcelGrid.Replace"

        ''' <summary>
        ''' All sixteen values here begin "GridColumn."; GridColumnAlignment is its own string
        ''' beside the three Align values, not a combination of them.
        ''' </summary>
        Public Const GridColumnSortAscending As String = "GridColumn.SortAscending"
        Public Const GridColumnSortDescending As String = "GridColumn.SortDescending"
        Public Const GridColumnGroupByField As String = "GridColumn.GroupByField"
        Public Const GridColumnGroupByBox As String = "GridColumn.GroupByBox"
        Public Const GridColumnRemove As String = "GridColumn.Remove"
        Public Const GridColumnBestFit As String = "GridColumn.BestFit"
        Public Const GridColumnClearFilter As String = "GridColumn.ClearFilter"
        Public Const GridColumnCustomizeView As String = "GridColumn.CustomizeView"
        Public Const GridColumnFindPanel As String = "GridColumn.FindPanel"
        Public Const GridColumnAlignLeft As String = "GridColumn.AlignLeft"
        Public Const GridColumnAlignRight As String = "GridColumn.AlignRight"
        Public Const GridColumnAlignCenter As String = "GridColumn.AlignCenter"
        Public Const GridColumnAlignment As String = "GridColumn.Alignment"
        Public Const GridColumnApplyDefaultView As String = "GridColumn.ApplyDefaultView"
        Public Const GridColumnApplyCurrentView As String = "GridColumn.ApplyCurrentView"
        Public Const GridColumnApplySettingsTo As String = "GridColumn.ApplySettingsTo"

        ''' <summary>
        ''' "Tree.Check" is a prefix of "Tree.CheckAll", and "Tree.Uncheck" of "Tree.UncheckAll", so
        ''' a StartsWith test cannot tell each pair apart while an equality test can.
        ''' </summary>
        Public Const TreeExpandAll As String = "Tree.ExpandAll"
        Public Const TreeCollapseAll As String = "Tree.CollapseAll"
        Public Const TreeCheckAll As String = "Tree.CheckAll"
        Public Const TreeUncheckAll As String = "Tree.UncheckAll"
        Public Const TreeCheck As String = "Tree.Check"
        Public Const TreeUncheck As String = "Tree.Uncheck"

        Public Const ListViewCheck As String = "ListView.Check"
        Public Const ListViewUncheck As String = "ListView.Uncheck"

        ''' <summary>
        ''' ServerFilterEdit and ServerFilterClear are the only two values with the "ServerFilter."
        ''' prefix.
        ''' </summary>
        Public Const ServerFilterEdit As String = "ServerFilter.Edit"
        Public Const ServerFilterClear As String = "ServerFilter.Clear"

        Public Const QuickFindSaveSearch As String = "QuickFind.SaveSearch"
        Public Const QuickFindSearchSubFolders As String = "QuickFind.SearchSubFolders"
        Public Const QuickFindSearchFullContent As String = "QuickFind.SearchFullContent"

        ''' <summary>
        ''' ApplicationDA is the only value with the "Application." prefix; its identifier keeps the
        ''' value's uppercase letters.
        ''' </summary>
        Public Const ApplicationDA As String = "Application.DA"

        Public Const NavigateForward As String = "NavigateForward"
        Public Const NavigateBackward As String = "NavigateBackward"
        Public Const NavigateUp As String = "NavigateUp"
        ''' <summary>
        ''' NewFolder is a prefix of NewFolderForContextMenus, NewFolderGroupMenu and
        ''' NewFolderGroupButton, and NewLibraryFolder is a prefix of
        ''' NewLibraryFolderForContextMenus, so only exact equality separates each plain entry from
        ''' its variants.
        ''' </summary>
        Public Const NewFolderForContextMenus As String = "NewFolderForContextMenus"
        Public Const NewLibraryFolderForContextMenus As String = "NewLibraryFolderForContextMenus"
        Public Const NewFolder As String = "NewFolder"
        Public Const NewLibraryFolder As String = "NewLibraryFolder"
        Public Const NewFolderGroupMenu As String = "NewFolderGroupMenu"
        Public Const NewFolderGroupButton As String = "NewFolderGroupButton"

        ''' <summary>
        ''' This block is mostly unprefixed; UserViewProfile is its one dotted value
        ''' ("User.ViewProfile").
        ''' </summary>
        Public Const RemoveReservation As String = "RemoveReservation"
        Public Const FileControl As String = "FileControl"
        Public Const Login As String = "Login"
        Public Const Logout As String = "Logout"
        Public Const UserViewProfile As String = "User.ViewProfile"
        ''' <summary>
        ''' AddFiles and AddFilesFolderContextMenu are two strings, so code keyed on one does not
        ''' see the other.
        ''' </summary>
        Public Const AddFiles As String = "AddFiles"
        Public Const AddFilesFolderContextMenu As String = "AddFilesFolderContextMenu"
        Public Const SetWorkingFolder As String = "SetWorkingFolder"
        Public Const PackAndGo As String = "PackAndGo"
        Public Const SendFile As String = "SendFile"
        ''' <summary>
        ''' SendLink, FolderSendLink, ItemSendLink ("Item.SendLink") and COSendLink ("CO.SendLink")
        ''' are all different values; "Send" is a prefix of SendFile and SendLink but not of
        ''' FolderSendLink.
        ''' </summary>
        Public Const SendLink As String = "SendLink"
        Public Const FolderSendLink As String = "FolderSendLink"
        Public Const Send As String = "Send"
        Public Const FileProperties As String = "FileProperties"
        ''' <summary>
        ''' FileOpen and FileAttachmentOpen have no dot, although FileEdit in a later block is
        ''' "File.Edit", so a leading "File" alone does not mark a group.
        ''' </summary>
        Public Const FileOpen As String = "FileOpen"
        Public Const FileAttachmentOpen As String = "FileAttachmentOpen"
        Public Const Purge As String = "Purge"
        ''' <summary>
        ''' Rename also appears as FolderRename, ShortcutRename, SearchRename and
        ''' CustomEntityRename, each under its own prefix.
        ''' </summary>
        Public Const Rename As String = "Rename"
        Public Const Replace As String = "Replace"
        Public Const EditProperties As String = "EditProperties"
        Public Const CopyDesign As String = "CopyDesign"
        Public Const SetProjectFile As String = "SetProjectFile"
        Public Const MarkAsUpToDate As String = "MarkAsUpToDate"
        Public Const MarkNeedingUpdate As String = "MarkNeedingUpdate"
        Public Const MoveToFolder As String = "MoveToFolder"
        Public Const CopyLink As String = "CopyLink"

        ''' <summary>
        ''' ViewPropertiesGrid is dotted ("View.PropertiesGrid"), while its neighbours NewLabel and
        ''' Labels are not.
        ''' </summary>
        Public Const ViewPropertiesGrid As String = "View.PropertiesGrid"
        Public Const NewLabel As String = "NewLabel"
        Public Const Labels As String = "Labels"

        Public Const DocumentOptions As String = "DocumentOptions"
        Public Const VaultSettings As String = "VaultSettings"
        Public Const GlobalSettings As String = "GlobalSettings"
        Public Const Admin As String = "Admin"

        ''' <summary>
        ''' UpdateView is a prefix of UpdateViewLocal, UpdateViewQueue and UpdateViewGroupMenu
        ''' further down.
        ''' </summary>
        Public Const ViewInWindow As String = "ViewInWindow"
        Public Const UpdateView As String = "UpdateView"
        Public Const MigrateRefIds As String = "MigrateRefIds"
        Public Const OpenWithViewer As String = "OpenWithViewer"
        Public Const CheckIn As String = "CheckIn"
        ''' <summary>
        ''' GetCheckOut and QuickCheckOut use "CheckOut" while UndoCheckout uses "Checkout"; the
        ''' "CO.File" block below repeats the same mix, so a case-sensitive match must use each
        ''' string exactly.
        ''' </summary>
        Public Const GetCheckOut As String = "GetCheckOut"
        Public Const QuickCheckOut As String = "QuickCheckOut"
        Public Const UndoCheckout As String = "UndoCheckout"
        Public Const Attachments As String = "Attachments"

        ''' <summary>
        ''' GoToWorkingFolder and GoToFolder use "GoTo", while GotoItem in a later block uses
        ''' "Goto".
        ''' </summary>
        Public Const CreateFileShortcut As String = "CreateFileShortcut"
        Public Const GoToWorkingFolder As String = "GoToWorkingFolder"
        Public Const GoToFolder As String = "GoToFolder"
        Public Const FolderProperties As String = "FolderProperties"

        ''' <summary>
        ''' FileEdit and the five PropertyEditingResults values begin "File."; a StartsWith test on
        ''' "File." also picks up FileRequestOwnership, FileRollbackLifecycle, FileAddProperties and
        ''' FileSyncProperties from later blocks.
        ''' </summary>
        Public Const FileEdit As String = "File.Edit"
        Public Const FilePropertyEditingResultsCopy As String = "File.PropertyEditingResultsCopy"
        Public Const FilePropertyEditingResultsGroup As String = "File.PropertyEditingResultsGroup"
        Public Const FilePropertyEditingResultsUngroup As String = "File.PropertyEditingResultsUngroup"
        Public Const FilePropertyEditingResultsGroupByBox As String = "File.PropertyEditingResultsGroupByBox"
        Public Const FilePropertyEditingResultsAutoColumnSize As String = "File.PropertyEditingResultsAutoColumnSize"

        ''' <summary>
        ''' FolderRename is "Folder.Rename"; FolderRequestOwnership and FolderReport share the
        ''' "Folder." prefix, but FolderProperties and FolderSendLink have no dot.
        ''' </summary>
        Public Const FolderRename As String = "Folder.Rename"

        Public Const AutodeskWeb As String = "Autodesk.Web"
        Public Const AutodeskManufacturing As String = "Autodesk.Manufacturing"
        Public Const AutodeskIdeaStation As String = "Autodesk.IdeaStation"

        ''' <summary>
        ''' ItemNewItem and ItemNewItemButton, like CONew and CONewButton, are separate strings;
        ''' each Button value extends the plain one, so equality is needed to keep them apart.
        ''' </summary>
        Public Const ItemNewItem As String = "Item.NewItem"
        Public Const ItemNewItemButton As String = "Item.NewItemButton"
        Public Const CONew As String = "CO.New"
        Public Const CONewButton As String = "CO.NewButton"

        ''' <summary>
        ''' ShareView and SharedViews differ at the sixth character, so neither is a prefix of the
        ''' other; only the "Item." and "CO." entries in this block are dotted, apart from
        ''' EntityPasteAsLink.
        ''' </summary>
        Public Const BatchPlot As String = "BatchPlot"
        Public Const ShareView As String = "ShareView"
        Public Const SharedViews As String = "SharedViews"
        Public Const CreatePDF As String = "CreatePDF"
        Public Const ItemImportFrom As String = "Item.ImportFrom"
        Public Const ItemExportTo As String = "Item.ExportTo"
        Public Const ItemBomExport As String = "Item.BomExport"
        Public Const ItemPackAndGo As String = "Item.PackAndGo"
        Public Const ItemSendLink As String = "Item.SendLink"
        Public Const COSendLink As String = "CO.SendLink"
        ''' <summary>
        ''' This is the only value with the "Entity." prefix; the custom entity values further down
        ''' begin "CustomEntity." and so do not match a test on "Entity.".
        ''' </summary>
        Public Const EntityPasteAsLink As String = "Entity.PasteAsLink"

        ''' <summary>
        ''' WorkSpaceSync is a prefix of WorkSpaceSyncGroup, while QuickWorkSpaceSync only contains
        ''' it in the middle.
        ''' </summary>
        Public Const COViewWorklistPanel As String = "CO.ViewWorklistPanel"
        Public Const WorkSpaceSync As String = "WorkSpaceSync"
        Public Const QuickWorkSpaceSync As String = "QuickWorkSpaceSync"
        Public Const WorkSpaceSyncGroup As String = "WorkSpaceSyncGroup"

        ''' <summary>
        ''' JobGoToFolder ("Job.GoToFolder") is one of four GoToFolder values, along with
        ''' ItemGoToFolder, COGoToFolder and the unprefixed GoToFolder.
        ''' </summary>
        Public Const ViewJobQueue As String = "ViewJobQueue"
        Public Const JobGoToFolder As String = "Job.GoToFolder"

        Public Const PublishSharepoint As String = "PublishSharepoint"

        ''' <summary>
        ''' AssignItem, GotoItem and OpenAssociatedItem are unprefixed; GotoItem is echoed by
        ''' COGotoItem ("CO.GotoItem") and FileAssocGotoItem, all with a lowercase "to".
        ''' </summary>
        Public Const AssignItem As String = "AssignItem"
        Public Const GotoItem As String = "GotoItem"
        Public Const OpenAssociatedItem As String = "OpenAssociatedItem"

        ''' <summary>
        ''' The "Item." group spans several blocks; ItemSaveBOMView and GenerateBOM keep an
        ''' uppercase "BOM", while ItemBomExport and the other ItemBom values write "Bom".
        ''' </summary>
        Public Const ItemOpen As String = "Item.Open"
        Public Const ItemUpdate As String = "Item.Update"
        Public Const ItemChangeNumber As String = "Item.ChangeNumber"
        Public Const ItemAttachments As String = "Item.Attachments"
        Public Const ItemRollbackLifecycle As String = "Item.RollbackLifecycle"
        Public Const ItemCreateShortcut As String = "Item.CreateShortcut"
        Public Const ItemShowAllVersions As String = "Item.ShowAllVersions"
        Public Const ItemShowReferenceDesignators As String = "Item.ShowReferenceDesignators"
        Public Const ItemShowNonPrimaryFileLinks As String = "Item.ShowNonPrimaryFileLinks"
        Public Const ItemSaveBOMView As String = "Item.SaveBOMView"

        Public Const GenerateBOM As String = "GenerateBOM"

        ''' <summary>
        ''' The "CO." values run through several blocks. COEdit is "CO.Edit", and removing its dot
        ''' would give the same text as the "COEdit." group below, so only the dot in the value
        ''' shows which group a string belongs to.
        ''' </summary>
        Public Const COView As String = "CO.View"
        Public Const COViewAndRespond As String = "CO.ViewAndRespond"
        Public Const COCancel As String = "CO.Cancel"
        Public Const COSubmit As String = "CO.Submit"
        Public Const COSubmitAndApprove As String = "CO.SubmitAndApprove"
        Public Const COFastTrack As String = "CO.FastTrack"
        Public Const COWithdraw As String = "CO.Withdraw"
        Public Const COReopen As String = "CO.Reopen"
        Public Const COReviewComment As String = "CO.ReviewComment"
        Public Const COReject As String = "CO.Reject"
        Public Const COApprove As String = "CO.Approve"
        Public Const COCloseCO As String = "CO.CloseCO"
        Public Const COEdit As String = "CO.Edit"
        Public Const COComment As String = "CO.Comment"
        Public Const COManageOwnership As String = "CO.ManageOwnership"
        Public Const COAssociateManageOwnership As String = "CO.AssociateManageOwnership"
        Public Const COMarkup As String = "CO.Markup"
        Public Const COEditRouting As String = "CO.EditRouting"
        Public Const COPrintSummary As String = "CO.PrintSummary"
        Public Const COCreateShortcut As String = "CO.CreateShortcut"

        ''' <summary>
        ''' ItemAddBomFromNewItem and ItemBomAddFromExistingItem put "Add" and "Bom" in different
        ''' orders, so no single shared stem finds both.
        ''' </summary>
        Public Const ItemViewFileInWindow As String = "Item.ViewFileInWindow"
        Public Const ItemPrimaryFileLink As String = "Item.PrimaryFileLink"
        Public Const ItemSecondaryFileLink As String = "Item.SecondaryFileLink"
        Public Const ItemStandardComponentLink As String = "Item.StandardComponentLink"
        Public Const ItemPrimarySubcomponentLink As String = "Item.PrimarySubcomponentLink"
        Public Const ItemSecondarySubcomponentLink As String = "Item.SecondarySubcomponentLink"
        Public Const ItemDeleteFileAssociation As String = "Item.DeleteFileAssociation"
        Public Const ItemAddFileLink As String = "Item.AddFileLink"
        Public Const ItemAddFileAttachment As String = "Item.AddFileAttachment"
        Public Const ItemSyncAssociatedFileProperties As String = "Item.SyncAssociatedFileProperties"
        Public Const ItemGoToFolder As String = "Item.GoToFolder"
        Public Const ItemModifyProperties As String = "Item.ModifyProperties"
        Public Const ItemAddRow As String = "Item.AddRow"
        Public Const ItemAddBomFromNewItem As String = "Item.AddBomFromNewItem"
        Public Const ItemBomAddFromExistingItem As String = "Item.BomAddFromExistingItem"
        Public Const ItemBomRemove As String = "Item.BomRemove"
        Public Const ItemBomTurnRowOn As String = "Item.BomTurnRowOn"
        Public Const ItemBomTurnRowOff As String = "Item.BomTurnRowOff"
        Public Const ItemBomTurnBranchOn As String = "Item.BomTurnBranchOn"
        Public Const ItemBomAssignToItem As String = "Item.BomAssignToItem"
        Public Const ItemCalculatedQuantity As String = "Item.CalculatedQuantity"
        Public Const ItemStaticQuantity As String = "Item.StaticQuantity"
        Public Const ItemManageOwnership As String = "Item.ManageOwnership"
        Public Const ItemPurgeItem As String = "Item.PurgeItem"
        Public Const ItemGotoMenu As String = "Item.GotoMenu"
        Public Const ItemReleaseLocks As String = "Item.ReleaseLocks"
        Public Const ItemBomReport As String = "Item.BomReport"

        Public Const CORefresh As String = "CO.Refresh"
        Public Const COOpenItem As String = "CO.OpenItem"
        ''' <summary>
        ''' "CO.AddRelatedItem" here is not the "COAddRelatedItem." prefix of the block further
        ''' down; only the position of the dot separates them.
        ''' </summary>
        Public Const COAddRelatedItem As String = "CO.AddRelatedItem"
        Public Const COGotoItem As String = "CO.GotoItem"
        Public Const COChangeState As String = "CO.ChangeState"
        Public Const COUpdateItem As String = "CO.UpdateItem"
        Public Const CORollbackItem As String = "CO.RollbackItem"
        Public Const CONewChangeOrderFromRecord As String = "CO.NewChangeOrderFromRecord"
        Public Const COAddRecordToChangeOrder As String = "CO.AddRecordToChangeOrder"
        Public Const COAddToChangeOrderMenu As String = "CO.AddToChangeOrderMenu"

        ''' <summary>
        ''' FileAssocOpenItem and FileAssocGotoItem are the only "FileAssoc." values; a test on
        ''' "File." misses them because their dot comes after "FileAssoc".
        ''' </summary>
        Public Const FileAssocOpenItem As String = "FileAssoc.OpenItem"
        Public Const FileAssocGotoItem As String = "FileAssoc.GotoItem"
        Public Const COGoToCOFromFile As String = "CO.GoToCOFromFile"
        Public Const COFileOpen As String = "CO.FileOpen"
        Public Const COFileViewInWindow As String = "CO.FileViewInWindow"
        Public Const COAddRelatedFile As String = "CO.AddRelatedFile"
        Public Const COFileCheckIn As String = "CO.FileCheckIn"
        Public Const COFileCheckOut As String = "CO.FileCheckOut"
        Public Const COFileQuickCheckOut As String = "CO.FileQuickCheckOut"
        Public Const COFileUndoCheckout As String = "CO.FileUndoCheckout"
        Public Const COFileChangeLifecycleState As String = "CO.FileChangeLifecycleState"
        Public Const COGoToFolder As String = "CO.GoToFolder"

        ''' <summary>
        ''' COComment ("CO.Comment") is a prefix of "CO.CommentAttachment" but not of
        ''' "CO.ReplyComment".
        ''' </summary>
        Public Const COReplyComment As String = "CO.ReplyComment"
        Public Const COCommentAttachment As String = "CO.CommentAttachment"

        ''' <summary>
        ''' ItemGoToItemCombo and COGoToCOCombo use "GoTo", unlike ItemGotoMenu ("Item.GotoMenu"),
        ''' so the casing of "to" varies within the Item group too.
        ''' </summary>
        Public Const ItemGoToItemCombo As String = "Item.GoToItemCombo"
        Public Const COGoToCOCombo As String = "CO.GoToCOCombo"

        Public Const COGoToCOFromItem As String = "CO.GoToCOFromItem"
        ''' <summary>
        ''' "ItemEdit." is a group of its own; a StartsWith("Item.") test misses all of these values
        ''' because the dot follows "ItemEdit".
        ''' </summary>
        Public Const ItemEditSave As String = "ItemEdit.Save"
        Public Const ItemEditSaveAndClose As String = "ItemEdit.SaveAndClose"
        Public Const ItemEditSaveAs As String = "ItemEdit.SaveAs"
        ''' <summary>
        ''' "ItemEdit.Save" is a prefix of "ItemEdit.SaveAndClose", "ItemEdit.SaveAs" and the
        ''' NotVisibleWhenNotAvailable variants, so only equality separates them.
        ''' </summary>
        Public Const ItemEditSaveNotVisibleWhenNotAvailable As String = "ItemEdit.SaveNotVisibleWhenNotAvailable"
        Public Const ItemEditSaveAndCloseNotVisibleWhenNotAvailable As String = "ItemEdit.SaveAndCloseNotVisibleWhenNotAvailable"
        Public Const ItemEditSaveCompositeNotVisibleWhenNotAvailable As String = "ItemEdit.SaveCompositeNotVisibleWhenNotAvailable"
        Public Const ItemEditEdit As String = "ItemEdit.Edit"
        Public Const ItemEditExitEdit As String = "ItemEdit.ExitEdit"
        Public Const ItemEditClose As String = "ItemEdit.Close"
        Public Const ItemEditRefresh As String = "ItemEdit.Refresh"
        Public Const ItemEditHelp As String = "ItemEdit.Help"
        Public Const ItemEditAppHelp As String = "ItemEdit.AppHelp"
        Public Const ItemEditViewSelector As String = "ItemEdit.ViewSelector"
        Public Const ItemEditRemoveBomItem As String = "ItemEdit.RemoveBomItem"
        Public Const ItemEditBomCompare As String = "ItemEdit.BomCompare"
        Public Const ItemEditBomCompareEditor As String = "ItemEdit.BomCompareEditor"
        Public Const ItemEditBomCompareRevisionsEditor As String = "ItemEdit.BomCompareRevisionsEditor"
        Public Const ItemEditFind As String = "ItemEdit.Find"
        Public Const ItemEditRestoreRowOrder As String = "ItemEdit.RestoreRowOrder"

        ''' <summary>
        ''' COEditSave through COEditAppHelp use the "COEdit." prefix; COEdit itself is "CO.Edit"
        ''' and is not one of them.
        ''' </summary>
        Public Const COEditSave As String = "COEdit.Save"
        Public Const COEditClose As String = "COEdit.Close"
        Public Const COEditRefresh As String = "COEdit.Refresh"
        Public Const COEditUpdateAllItems As String = "COEdit.UpdateAllItems"
        Public Const COEditHelp As String = "COEdit.Help"
        Public Const COEditAppHelp As String = "COEdit.AppHelp"

        ''' <summary>
        ''' These values use a third CO-based prefix, "COAddRelatedItem."; their identifiers begin
        ''' like COAddRelatedItem, but their values do not begin with its value.
        ''' </summary>
        Public Const COAddRelatedItemBomViewCheck As String = "COAddRelatedItem.BomViewCheck"
        Public Const COAddRelatedItemBomViewUncheck As String = "COAddRelatedItem.BomViewUncheck"
        Public Const COAddRelatedItemTreeViewCheckAll As String = "COAddRelatedItem.TreeViewCheckAll"
        Public Const COAddRelatedItemTreeViewUncheckAll As String = "COAddRelatedItem.TreeViewUncheckAll"

        Public Const PortalSubMenu As String = "Portal.SubMenu"
        Public Const PortalManualPush As String = "Portal.ManualPush"
        Public Const PortalManualPull As String = "Portal.ManualPull"

        Public Const ProductstreamHelp As String = "Productstream.Help"
        Public Const ProductstreamKnowledgeBase As String = "Productstream.KnowledgeBase"
        Public Const ProductstreamAbout As String = "Productstream.About"

        ''' <summary>
        ''' The three RequestOwnership values differ only in their prefix: "Folder.", "File." or
        ''' "CustomEntity.".
        ''' </summary>
        Public Const FolderRequestOwnership As String = "Folder.RequestOwnership"
        Public Const FileRequestOwnership As String = "File.RequestOwnership"
        Public Const CustomEntityRequestOwnership As String = "CustomEntity.RequestOwnership"

        ''' <summary>
        ''' UpdateViewLocal, UpdateViewQueue and UpdateViewGroupMenu, and the three
        ''' UpdateRevisionBlock values, each extend a common stem; for the view set, the bare stem
        ''' UpdateView is also a value.
        ''' </summary>
        Public Const UpdateViewLocal As String = "UpdateViewLocal"
        Public Const UpdateViewQueue As String = "UpdateViewQueue"
        Public Const UpdateViewGroupMenu As String = "UpdateViewGroupMenu"
        Public Const UpdateRevisionBlockLocally As String = "UpdateRevisionBlockLocally"
        Public Const UpdateRevisionBlockQueue As String = "UpdateRevisionBlockQueue"
        Public Const UpdateRevisionBlockGroupMenu As String = "UpdateRevisionBlockGroupMenu"
        ''' <summary>
        ''' ChangeLifecycleState is unprefixed, while COFileChangeLifecycleState is
        ''' "CO.FileChangeLifecycleState"; FileRollbackLifecycle matches ItemRollbackLifecycle apart
        ''' from the prefix.
        ''' </summary>
        Public Const ChangeCategory As String = "ChangeCategory"
        Public Const ChangeLifecycleState As String = "ChangeLifecycleState"
        Public Const ChangeRevision As String = "ChangeRevision"
        Public Const FileRollbackLifecycle As String = "File.RollbackLifecycle"
        Public Const FileAddProperties As String = "File.AddProperties"
        Public Const FileSyncProperties As String = "File.SyncProperties"
        Public Const FolderReport As String = "Folder.Report"
        Public Const AppManager As String = "AppManager"

        ''' <summary>
        ''' These five and CustomEntityRequestOwnership are the six values with the "CustomEntity."
        ''' prefix; CustomEntityNew is a prefix of CustomEntityNewButton.
        ''' </summary>
        Public Const CustomEntityNew As String = "CustomEntity.New"
        Public Const CustomEntityNewButton As String = "CustomEntity.NewButton"
        Public Const CustomEntityCreateShortcut As String = "CustomEntity.CreateShortcut"
        Public Const CustomEntityGoTo As String = "CustomEntity.GoTo"
        Public Const CustomEntityRename As String = "CustomEntity.Rename"

        ''' <summary>
        ''' The value is a dotted prefix followed by a hyphenated GUID without braces; the
        ''' identifier is the same text with the dots and hyphens dropped, so the value cannot be
        ''' rebuilt from the identifier alone.
        ''' </summary>
        Public Const AutodeskInsertFromVaultF6C088B54FCD475A9993C10ABBC771C3 As String = "Autodesk.InsertFromVault.F6C088B5-4FCD-475A-9993-C10ABBC771C3"

    End Class
End Namespace
