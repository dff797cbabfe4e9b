' Stand-in for the PDM system's server/web services: the data classes of categories, behaviours, lifecycles and revision schemes.
Namespace Autodesk.Connectivity.WebServices

	Public Class Cat
		Public Property Id As Long
		Public Property Name As String
		Public Property SysName As String
		Public Property EntClassIdArray As String()
	End Class

	''' <summary>One behaviour of a category, e.g. a property it carries or the lifecycle it starts in.</summary>
	Public Class Bhv
		Public Property Id As Long
		Public Property Name As String
		Public Property DisplayName As String
	End Class

	Public Class BhvCfg
		Public Property Name As String
		Public Property BhvArray As Bhv()
	End Class

	Public Class CatCfg
		Public Property Cat As Cat
		Public Property BhvCfgArray As BhvCfg()
	End Class

	Public Class LfCycState
		Public Property Id As Long
		Public Property Name As String
		Public Property DispName As String
		Public Property LfCycDefId As Long
		Public Property IsDflt As Boolean
		Public Property DispOrder As Integer
		Public Property IsObsoleteState As Boolean
		Public Property IsReleasedState As Boolean
	End Class

	Public Class LfCycTrans
		Public Property Id As Long
		Public Property FromId As Long
		Public Property ToId As Long
	End Class

	Public Class LfCycDef
		Public Property Id As Long
		Public Property SysName As String
		Public Property DispName As String
		Public Property StateArray As LfCycState()
		Public Property TransArray As LfCycTrans()
	End Class

	''' <summary>A revision scheme: the labels revisions take, in order.</summary>
	Public Class RevDef
		Public Property Id As Long
		Public Property SysName As String
		Public Property DispName As String
		Public Property Labels As String()
	End Class

	Public Class RevDefInfo
		Public Property RevDefArray As RevDef()
	End Class

End Namespace
