' Stand-in for the PDM system's server/web services: the data classes of users, roles, access control, sessions and the server's facts.
Namespace Autodesk.Connectivity.WebServices

	Public Class User
		Public Property Id As Long
		Public Property Name As String
		Public Property IsActive As Boolean
	End Class

	Public Class Role
		Public Property Id As Long
		Public Property Name As String
	End Class

	''' <summary>A log-on: the ticket that names it and the user it acts for.</summary>
	Public Class Session
		Public Property Id As String
		Public Property User As User
	End Class

	''' <summary>One access entry: what a user or group may do.</summary>
	Public Class ACE
	End Class

	Public Class ACL
		Public Property Id As Long
		Public Property ACEArray As ACE()
	End Class

	Public Class EntsAndACLs
		Public Property ACLArray As ACL()
	End Class

	Public Class Product
		Public Property ProductVersion As String
		Public Property IsProfessionalEdition As Boolean
	End Class

	''' <summary>A reason a request was refused for one entity.</summary>
	Public Class ProductRestric
	End Class

	Public Class ServerCfg
		Public Property CtntSrcArray As CtntSrc()
	End Class

End Namespace
