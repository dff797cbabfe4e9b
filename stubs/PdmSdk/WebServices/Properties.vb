' Stand-in for the PDM system's server/web services: the data classes of property definitions, values, mappings and searches.
Namespace Autodesk.Connectivity.WebServices

	Public Enum DataType
		Text = 0
		Numeric = 1
		Bool = 2
		DateTime = 3
		Image = 4
	End Enum

	Public Enum PropertySearchType
		SingleProperty = 0
		AllProperties = 1
		AllPropertiesAndContent = 2
	End Enum

	Public Enum SearchRuleType
		Must = 0
		May = 1
		MustNot = 2
	End Enum

	''' <summary>Whether a mapped value goes from the file content to the vault, the other way, or both.</summary>
	Public Enum AllowedMappingDirection
		ReadAndWrite = 0
		Read = 1
		Write = 2
	End Enum

	''' <summary>The entity classes a property definition belongs to.</summary>
	Public Class EntClassAssoc
		Public Property EntClassId As String
	End Class

	Public Class PropDef
		Public Property Id As Long
		Public Property SysName As String
		Public Property DispName As String
		Public Property Typ As DataType
		Public Property IsSys As Boolean
		Public Property IsAct As Boolean
		Public Property DfltVal As Object
		Public Property EntClassAssocArray As EntClassAssoc()
	End Class

	''' <summary>The value of one property of one entity (EntityId is the iteration or version id).</summary>
	Public Class PropInst
		Public Property EntityId As Long
		Public Property PropDefId As Long
		Public Property Val As Object
		Public Property Def As PropDef
	End Class

	Public Class PropInstParam
		Public Property PropDefId As Long
		Public Property Val As Object
	End Class

	Public Class PropInstParamArray
		Public Property Items As PropInstParam()
	End Class

	''' <summary>A content source: the kind of program whose files carry properties in their content.</summary>
	Public Class CtntSrc
		Public Property Id As Long
		Public Property SysName As String
		Public Property DispName As String
	End Class

	''' <summary>A property inside file content (named by a moniker) mapped to a vault property.</summary>
	Public Class CtntSrcPropDef
		Public Property Moniker As String
		Public Property CanCreateNew As Boolean
		Public Property MapDirection As AllowedMappingDirection
	End Class

	Public Class EntClassCtntSrcPropCfg
		Public Property EntClassId As String
		Public Property CtntSrcPropDefArray As CtntSrcPropDef()
	End Class

	''' <summary>A constraint on a property for a category, e.g. a required value.</summary>
	Public Class PropConstr
		Public Property CatId As Long
		Public Property PropDefId As Long
		Public Property Typ As String
		Public Property Val As Object
	End Class

	Public Class PropDefInfo
		Public Property PropDef As PropDef
		Public Property EntClassCtntSrcPropCfgArray As EntClassCtntSrcPropCfg()
		Public Property PropConstrArray As PropConstr()
		Public Property ListValArray As Object()
	End Class

	''' <summary>A mapped property whose value in the vault differs from the file content.</summary>
	Public Class PropEquivFail
		Public Property PropDefId As Long
		Public Property Moniker As String
	End Class

	Public Class PropCompFail
		Public Property EntityId As Long
		Public Property PropEquivFailArray As PropEquivFail()
	End Class

	''' <summary>One search condition; SrchOper: 1 contains, 2 does not contain, 3 is exactly, 4 is empty, 5 is not empty.</summary>
	Public Class SrchCond
		Public Property PropDefId As Long
		Public Property PropTyp As PropertySearchType
		Public Property SrchOper As Long
		Public Property SrchRule As SearchRuleType
		Public Property SrchTxt As String
	End Class

	Public Class SrchStatus
		Public Property TotalHits As Integer
	End Class

End Namespace
