Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Loader.Vault

Namespace Zalnomex.Common.Extension.Entries
	''' <summary>
	''' Base of an extension's job-processor entry. ExecuteJob prepares the job's data from the job
	''' processor's context and job; the entry's command set then runs it and records how it ended.
	''' </summary>
	Public Class JobProcessor
		Implements Entry

		Private Shared _instance As JobProcessor

		Public Shared ReadOnly Property Instance As JobProcessor
			Get
				Return _instance
			End Get
		End Property

		Public Property Loader As LoaderJobProcessor

		''' <summary>The job types this entry processes.</summary>
		Public Overridable ReadOnly Property SupportedJobs As IEnumerable(Of String)
			Get
				Return Enumerable.Empty(Of String)()
			End Get
		End Property

		''' <summary>The job being processed: its entity, its vault service and the CAD server.</summary>
		Public Property JobData As JobData

		Public Property InventorService As InventorService

		''' <summary>Why the job being processed failed; Nothing while it succeeds.</summary>
		Public Property JobException As Exception

		Public Overridable Sub Load(ByRef loader As Object) Implements Entry.Load
			Me.Loader = CType(loader, LoaderJobProcessor)
			_instance = Me
		End Sub

		''' <summary>
		''' context is the job processor's IJobProcessorServices, job its IJob. This instance becomes
		''' the current one, so the command set finds the job's data through Instance.
		''' </summary>
		Public Overridable Sub ExecuteJob(context As Object, job As Object)
			_instance = Me
			JobException = Nothing
			JobData = New JobData(context, job)
			InventorService = New InventorService(JobData.InventorServer)
		End Sub
	End Class
End Namespace
