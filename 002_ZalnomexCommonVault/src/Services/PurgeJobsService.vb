' Cleans up failed jobs in the Vault job queue by the purger rules of the scheduled purge job read
' from ConfigurationService. Each rule picks failed jobs by error text and job type, then either
' deletes them or queues a copy on the same entity and deletes the original. A resubmitted copy
' carries a JobResubmitCount parameter, and PurgeJobs resubmits only jobs without it.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Utils

Namespace Services

    Public Class PurgeJobsService

#Region "Public methods"

        Public Shared Sub PurgeJobs()
            Dim jobPurge = ConfigurationService.JobsScheduled.OfType(Of JobScheduledJobPurge).FirstOrDefault()
            ' The purge settings come only from the registered scheduled job list, so without an
            ' entry the method stops before touching any job.
            If jobPurge Is Nothing Then Throw New Exception("Job not registred until restart, please restart jobprocessor")
            For Each jobPurger As JobPurger In DirectCast(jobPurge.JobPurging, JobPurging).JobPurgers.OfType(Of JobPurger)
                ' The queue is read again for each purger, so a later rule does not see jobs an
                ' earlier rule already deleted.
                Dim jobs = VaultService.Instance.Connection.WebServiceManager.JobService.GetJobsByDate(100000, New DateTime(2000, 1, 1))
                For Each nextJob In jobs
                    If nextJob.StatusCode = JobStatus.Failure Then
                        ' A blank ErrorMessage matches every failed job; otherwise the status
                        ' message must contain it, ignoring case.
                        If String.IsNullOrWhiteSpace(jobPurger.ErrorMessage) OrElse nextJob.StatusMsg.ToUpper.Contains(jobPurger.ErrorMessage.ToUpper) Then
                            ' With OnlySpecifiedJobs off, every job type qualifies; otherwise the
                            ' type must match a listed name, ignoring case.
                            If Not jobPurger.OnlySpecifiedJobs OrElse jobPurger.JobNames.Any(Function(x) x.Name.ToUpper = nextJob.Typ.ToUpper) Then
                                Select Case jobPurger.Action
                                    Case JobPurgeAction.Delete
                                        VaultService.Instance.Connection.WebServiceManager.JobService.DeleteJobById(nextJob.Id)
                                    Case JobPurgeAction.Resubmit
                                        Dim params = nextJob.ParamArray
                                        ' Jobs that already carry the counter are skipped, so a
                                        ' resubmitted copy that fails again stays in the queue.
                                        If Not params.Any(Function(x) x.Name = "JobResubmitCount") Then
                                            Dim entity = VaultService.Instance.GetEntityByJob(nextJob)
                                            Dim job As New JobBase(nextJob.Typ, nextJob.Descr) With {.Priority = nextJob.Priority}
                                            Dim jobParameters = GetJobParametersAndStepUpResubmitCount(nextJob)

                                            VaultService.Instance.QueueJobs(entity.ToSingleArray(), job.ToSingleArray(),
                                                                jobParameters, -1, -1, -1, -1, Nothing)
                                            ' The original is removed only after the copy is
                                            ' queued, so if queuing throws, the failed job
                                            ' remains.
                                            VaultService.Instance.Connection.WebServiceManager.JobService.DeleteJobById(nextJob.Id)
                                        End If
                                End Select
                            End If
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies all of the job's parameters and sets JobResubmitCount one above its stored value,
        ''' or to 1 when it is absent; for example, a stored "2" becomes 3.
        ''' </summary>
        Public Shared Function GetJobParametersAndStepUpResubmitCount(currentJob As Job) As Dictionary(Of String, String)
            Dim jobParameters = currentJob.ParamArray.ToDictionary(Function(x) x.Name, Function(y) y.Val)
            Dim attemptCounter = 1 'we put 1 because current session is 1

            Dim currentResubmits = currentJob.ParamArray.FirstOrDefault(Function(x) x.Name = "JobResubmitCount")

            If currentResubmits IsNot Nothing Then
                attemptCounter += currentResubmits.Val
                jobParameters.Remove("JobResubmitCount")
            End If

            jobParameters.Add("JobResubmitCount", attemptCounter)


            Return jobParameters
        End Function

#End Region

    End Class
End Namespace
