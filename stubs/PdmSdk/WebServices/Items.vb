' Stand-in for the PDM system's server/web services: the data classes of items, their BOM, file links and attachments.
Namespace Autodesk.Connectivity.WebServices

	''' <summary>Kinds of links from an item to files; flags, so several can be asked for at once.</summary>
	<Flags>
	Public Enum ItemFileLnkTypOpt
		None = 0
		Primary = 1
		PrimarySub = 2
		Secondary = 4
		SecondarySub = 8
		StandardComponent = 16
		Tertiary = 32
	End Enum

	Public Enum ItemAssignAll
		[Default] = 0
		Yes = 1
		No = 2
	End Enum

	Public Enum BOMTyp
		Latest = 0
		Released = 1
		Tip = 2
	End Enum

	<Flags>
	Public Enum BOMViewEditOptions
		None = 0
		ReturnOccurrences = 1
		OmitParents = 2
	End Enum

	Public Enum BOMEditAction
		Add = 0
		Update = 1
		Delete = 2
	End Enum

	Public Enum ItemAssocType
		Child = 0
		Parent = 1
	End Enum

	''' <summary>One iteration of an item revision: Id is the iteration, RevId the revision, MasterId the item.</summary>
	Public Class Item
		Public Property Id As Long
		Public Property MasterId As Long
		Public Property RevId As Long
		Public Property ItemNum As String
		Public Property RevNum As String
		Public Property RevDefId As Long
		Public Property Title As String
		Public Property Detail As String
		Public Property UnitId As Long
		Public Property Units As String
		Public Property CatId As Long
		Public Property CatName As String
		Public Property LfCycStateId As Long
		Public Property Lfcycmoddefid As Long
		Public Property LfCyc As EntLfCyc
		Public Property Locked As Boolean
		Public Property EditUserId As Long
		Public Property CreateUserName As String
		Public Property LastModUserName As String
		Public Property Comm As String
	End Class

	''' <summary>A number given to an item by a numbering scheme.</summary>
	Public Class ItemNum
		Public Property ItemNum1 As String
	End Class

	''' <summary>A BOM line: the child item of a parent item iteration.</summary>
	Public Class ItemAssoc
		Public Property Id As Long
		Public Property Typ As ItemAssocType
		Public Property ParItemID As Long
		Public Property UsgRevId As Long
		Public Property CldItemID As Long
		Public Property CldItemMasterID As Long
		Public Property BOMOrder As Integer
		Public Property PositionNum As String
		Public Property Quant As Double
		Public Property UnitID As Long
		Public Property UnitSize As Double
		Public Property InstCount As Integer
		Public Property IsStatic As Boolean
		Public Property IsIncluded As Boolean
	End Class

	''' <summary>A change to one BOM line.</summary>
	Public Class ItemAssocParam
		Public Property Id As Long
		Public Property EditAct As BOMEditAction
		Public Property CldItemID As Long
		Public Property BOMOrder As Integer
		Public Property PositionNum As String
		Public Property Quant As Double
		Public Property UnitID As Long
		Public Property UnitSize As Double
		Public Property InstCount As Integer
		Public Property IsStatic As Boolean
		Public Property IsIncluded As Boolean
	End Class

	Public Class ItemBOM
		Public Property ItemRevArray As Item()
		Public Property ItemAssocArray As ItemAssoc()
	End Class

	''' <summary>A link from an item iteration to a file version.</summary>
	Public Class ItemFileAssoc
		Public Property Id As Long
		Public Property ParItemId As Long
		Public Property CldFileId As Long
		Public Property Typ As ItemFileLnkTypOpt
	End Class

	''' <summary>A file attached to an item; a pinned attachment keeps its version.</summary>
	Public Class Attmt
		Public Property FileId As Long
		Public Property Pin As Boolean
	End Class

	Public Class ItemAttmt
		Public Property ItemId As Long
		Public Property AttmtArray As Attmt()
	End Class

	Public Class UnitOfMeasure
		Public Property Id As Long
		Public Property UnitName As String
		Public Property Abbreviation As String
		Public Property SysName As String
	End Class

	''' <summary>The order in which the files of an item update are taken, by file version id.</summary>
	Public Class GetPromoteOrderResults
		Public Property PrimaryArray As Long()
		Public Property NonPrimaryArray As Long()
	End Class

	''' <summary>The items an item update left open for edit, with one status each (1 = nothing changed).</summary>
	Public Class ItemsAndFiles
		Public Property ItemRevArray As Item()
		Public Property StatusArray As Integer()
	End Class

End Namespace
