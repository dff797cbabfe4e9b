' Stand-in for the job processor's extension interface: the job handler it calls and what it hands the handler.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

Namespace Autodesk.Connectivity.JobProcessor.Extensibility

	''' <summary>How a job ended; the job processor records it on the job in the queue.</summary>
	Public Enum JobOutcome
		Success = 0
		Failure = 1
	End Enum

	''' <summary>A job taken from the queue.</summary>
	Public Interface IJob
		ReadOnly Property Id As Long
		ReadOnly Property VaultName As String
		ReadOnly Property JobType As String
		ReadOnly Property Description As String
		ReadOnly Property Params As Dictionary(Of String, String)
		ReadOnly Property Priority As Integer
	End Interface

	''' <summary>What the job processor offers a handler: its connection and its CAD server object.</summary>
	Public Interface IJobProcessorServices
		ReadOnly Property Connection As Connection
		ReadOnly Property InventorObject As Object
	End Interface

	''' <summary>
	''' A job handler. The job processor asks CanProcess for each job type it meets and hands the jobs of the
	''' types accepted to Execute, recording the outcome (Failure also when Execute throws).
	''' </summary>
	Public Interface IJobHandler
		Function CanProcess(jobType As String) As Boolean
		Function Execute(context As IJobProcessorServices, job As IJob) As JobOutcome
	End Interface

End Namespace
