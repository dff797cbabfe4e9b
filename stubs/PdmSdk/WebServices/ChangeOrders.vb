' Stand-in for the PDM system's server/web services: the data classes of change orders and custom objects.
Namespace Autodesk.Connectivity.WebServices

	Public Class ChangeOrder
		Public Property Id As Long
		Public Property Num As String
		Public Property Title As String
		Public Property Descr As String
		Public Property Deadline As DateTime
		Public Property StateId As Long
		Public Property Locked As Boolean
		Public Property CreateUserName As String
	End Class

	''' <summary>A change order with the ids of its attachments.</summary>
	Public Class ChangeOrderGrp
		Public Property AttmtIdArray As Long()
	End Class

	''' <summary>The records of one entity class on a change order: the latest iteration ids.</summary>
	Public Class ChangeOrderEntAssoc
		Public Property ChangeOrderId As Long
		Public Property EntClassId As String
		Public Property EntIdArray As Long()
	End Class

	''' <summary>A custom object definition (the kind of a custom object).</summary>
	Public Class CustEntDef
		Public Property Id As Long
		Public Property Name As String
		Public Property DispName As String
		Public Property IconBytes As Byte()
	End Class

	Public Class CustEnt
		Public Property Id As Long
		Public Property Name As String
		Public Property Num As String
		Public Property CustEntDefId As Long
		Public Property Cat As CatInfo
		Public Property LfCyc As EntLfCyc
		Public Property LfCycDefId As Long
		Public Property LfCycStateId As Long
		Public Property Locked As Boolean
		Public Property CreateUserId As Long
	End Class

End Namespace
