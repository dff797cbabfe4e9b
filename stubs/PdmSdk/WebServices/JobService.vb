' Stand-in for the PDM system's server/web services: the job service (job queue, job status, scheduled jobs).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	''' <summary>
	''' The job queue. A job processor takes jobs with ReserveNextJob and reports with UpdateJobSuccess (the job
	''' leaves the queue) or UpdateJobFailure (it stays, failed, with the message). Scheduled jobs are queued by
	''' the server when they are due: on every call that reads the queue.
	''' </summary>
	Public Class JobService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function AddJob(jobType As String, description As String, parameters As JobParam(), priority As Integer) As Job
			Return Store.Write(Function(d) d.QueueJob(jobType, description, parameters, priority, UserId))
		End Function

		''' <summary>The queued jobs added since startDate, at most maxJobs, in queue order.</summary>
		Public Function GetJobsByDate(maxJobs As Integer, startDate As DateTime) As Job()
			Return Store.Write(Function(d)
								   d.QueueDueScheduledJobs()
								   Return d.Jobs.Where(Function(j) j.CreateDate >= startDate).Take(maxJobs).ToArray()
							   End Function)
		End Function

		Public Sub DeleteJobById(jobId As Long)
			Store.Write(Sub(d)
							If d.Jobs.RemoveAll(Function(j) j.Id = jobId) = 0 Then Throw New WebServiceException($"No job with id {jobId}")
						End Sub)
		End Sub

		''' <summary>Takes the next ready job of the types (all types when Nothing): highest priority (lowest number) first, then oldest.</summary>
		Public Function ReserveNextJob(jobTypes As String()) As Job
			Return Store.Write(Function(d)
								   d.QueueDueScheduledJobs()
								   Dim job = d.Jobs.Where(Function(j) j.StatusCode = JobStatus.Ready AndAlso (jobTypes Is Nothing OrElse jobTypes.Contains(j.Typ, StringComparer.OrdinalIgnoreCase))).
									   OrderBy(Function(j) j.Priority).ThenBy(Function(j) j.Id).FirstOrDefault()
								   If job IsNot Nothing Then job.StatusCode = JobStatus.Running
								   Return job
							   End Function)
		End Function

		Public Sub UpdateJobSuccess(jobId As Long)
			Store.Write(Sub(d) d.Jobs.Remove(d.JobById(jobId)))
		End Sub

		Public Sub UpdateJobFailure(jobId As Long, message As String)
			Store.Write(Sub(d)
							Dim job = d.JobById(jobId)
							job.StatusCode = JobStatus.Failure
							job.StatusMsg = message
						End Sub)
		End Sub

		''' <summary>Whether the user may call each of the named service methods: only administrators may.</summary>
		Public Function CheckRolePermissions(apiCallNames As String()) As Boolean()
			Return Store.Read(Function(d) d.RolePermissions(UserId, apiCallNames))
		End Function

		Public Function GetScheduledJobs() As SchedJob()
			Return Store.Read(Function(d) d.ScheduledJobs.ToArray())
		End Function

		''' <summary>Schedules a job of the type named by jobName: queued at startDate and every intervalMinutes after.</summary>
		Public Function AddScheduledJob(jobName As String, description As String, parameters As JobParam(), priority As Integer, startDate As DateTime, intervalMinutes As Integer) As SchedJob
			Return Store.Write(Function(d)
								   Dim job = New SchedJob With {.Id = d.NewId(), .Name = jobName, .JobTyp = jobName, .Descr = description, .[ParamArray] = If(parameters, {}),
									   .Priority = priority, .StartDate = startDate, .IntervalMinutes = intervalMinutes}
								   d.ScheduledJobs.Add(job)
								   Return job
							   End Function)
		End Function

		Public Sub DeleteScheduledJob(scheduledJobId As Long)
			Store.Write(Sub(d)
							If d.ScheduledJobs.RemoveAll(Function(j) j.Id = scheduledJobId) = 0 Then Throw New WebServiceException($"No scheduled job with id {scheduledJobId}")
						End Sub)
		End Sub

	End Class

	Partial Friend Class StoreData

		Friend Function QueueJob(jobType As String, description As String, parameters As JobParam(), priority As Integer, userId As Long) As Job
			If String.IsNullOrWhiteSpace(jobType) Then Throw New WebServiceException("A job needs a type")
			Dim job = New Job With {.Id = NewId(), .Typ = jobType, .Descr = description, .[ParamArray] = If(parameters, {}), .Priority = priority,
				.CreateDate = DateTime.Now, .CreateUserName = UserName(userId), .StatusCode = JobStatus.Ready, .IsOnSite = True}
			Jobs.Add(job)
			Return job
		End Function

		Friend Function JobById(jobId As Long) As Job
			Dim job = Jobs.FirstOrDefault(Function(j) j.Id = jobId)
			If job Is Nothing Then Throw New WebServiceException($"No job with id {jobId}")
			Return job
		End Function

		''' <summary>Queues each scheduled job whose time has come and moves its time on by its interval.</summary>
		Friend Sub QueueDueScheduledJobs()
			For Each scheduled In ScheduledJobs
				If scheduled.StartDate <= DateTime.Now Then
					QueueJob(scheduled.JobTyp, scheduled.Descr, scheduled.[ParamArray], scheduled.Priority, 0)
					Dim interval = TimeSpan.FromMinutes(Math.Max(1, scheduled.IntervalMinutes))
					While scheduled.StartDate <= DateTime.Now
						scheduled.StartDate = scheduled.StartDate.Add(interval)
					End While
				End If
			Next
		End Sub

		Friend Function RolePermissions(userId As Long, apiCallNames As String()) As Boolean()
			Dim user = Users.First(Function(u) u.User.Id = userId)
			Dim isAdministrator = Roles.Any(Function(r) user.RoleIds.Contains(r.Id) AndAlso r.Name = "Administrator")
			Return If(apiCallNames, {}).Select(Function(n) isAdministrator).ToArray()
		End Function

	End Class

End Namespace
