' Stand-in for the PDM system's server/web services: the data classes of the job queue and scheduled jobs.
Namespace Autodesk.Connectivity.WebServices

	Public Enum JobStatus
		Ready = 0
		Running = 1
		Success = 2
		Failure = 3
	End Enum

	Public Class JobParam
		Public Property Name As String
		Public Property Val As String
	End Class

	Public Class Job
		Public Property Id As Long
		Public Property Typ As String
		Public Property Descr As String
		Public Property Priority As Integer
		Public Property [ParamArray] As JobParam()
		Public Property CreateDate As DateTime
		Public Property CreateUserName As String
		Public Property StatusCode As JobStatus
		Public Property StatusMsg As String
		Public Property IsOnSite As Boolean
	End Class

	''' <summary>A job the server queues every IntervalMinutes from StartDate on.</summary>
	Public Class SchedJob
		Public Property Id As Long
		Public Property Name As String
		Public Property JobTyp As String
		Public Property Descr As String
		Public Property Priority As Integer
		Public Property [ParamArray] As JobParam()
		Public Property StartDate As DateTime
		Public Property IntervalMinutes As Integer
	End Class

End Namespace
