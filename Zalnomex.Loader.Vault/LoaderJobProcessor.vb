Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common.Extension.Entries

Namespace Zalnomex.Loader.Vault
	''' <summary>
	''' The job handler the job processor loads. It creates the extensions' job-processor entries,
	''' takes the job types they support and hands each job to the entry that supports it.
	''' </summary>
	Public Class LoaderJobProcessor
		Implements IJobHandler

		Public Sub New()
			For Each entry In Functions.CreateEntries(Of JobProcessor)()
				DirectCast(entry, Entry).Load(Me)
				Entries.Add(entry)
			Next
		End Sub

		Public ReadOnly Property Entries As New List(Of JobProcessor)

		Public Function CanProcess(jobType As String) As Boolean Implements IJobHandler.CanProcess
			Return Entries.Any(Function(x) x.SupportedJobs.Contains(jobType))
		End Function

		''' <summary>
		''' The entry's command set reports a failure by recording it on the entry; it is thrown on, so
		''' the job processor records the job as failed with its message.
		''' </summary>
		Public Function Execute(context As IJobProcessorServices, job As IJob) As JobOutcome Implements IJobHandler.Execute
			Dim entry = Entries.First(Function(x) x.SupportedJobs.Contains(job.JobType))
			entry.ExecuteJob(context, job)
			If entry.JobException IsNot Nothing Then Throw New Exception(entry.JobException.Message, entry.JobException)
			Return JobOutcome.Success
		End Function

	End Class
End Namespace
