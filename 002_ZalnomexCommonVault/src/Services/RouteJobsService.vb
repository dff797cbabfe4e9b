' Moves waiting jobs from one Vault server's job queue to another's, once for each router
' configured on the scheduled routing job. For each router it opens web service managers on the
' source and target servers with the router's user and password and the current vault name. Each
' matching job is then deleted at the source and added at the target with the same type,
' description, parameters and priority. On a failure, a job already deleted is added back at the
' source, and the whole run stops.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer

Namespace Services

    Public Class RouteJobsService


#Region "Public methods"

        Public Shared Sub RouteJobs()
            Dim jobRouting = ConfigurationService.JobsScheduled.OfType(Of JobScheduledJobRoute).FirstOrDefault()
            ' Routing settings come only from the registered scheduled jobs, so without an entry
            ' no queue is touched.
            If jobRouting Is Nothing Then Throw New Exception("Job not registred until restart, please restart jobprocessor")
            For Each jobRouter As JobRouter In DirectCast(jobRouting.JobRouting, JobRouting).JobRouters.OfType(Of JobRouter)
                Dim sourceVaultLogin As New UserPasswordCredentials(New ServerIdentities _
                                                                    With {
                                                                        .DataServer = jobRouter.FromDataServer,
                                                                        .FileServer = jobRouter.FromFileServer
                                                                    }, VaultService.Instance.VaultName, jobRouter.UserName, jobRouter.UserPassword, False)
                Dim targetVaultLogin As New UserPasswordCredentials(New ServerIdentities _
                                                                    With {
                                                                     .DataServer = jobRouter.ToDataServer,
                                                                     .FileServer = jobRouter.ToFileServer
                                                                 }, VaultService.Instance.VaultName, jobRouter.UserName, jobRouter.UserPassword, False)
                ' Both managers are disposed at the end of each router, so no connection is shared
                ' between routers.
                Using manager = New WebServiceManager(sourceVaultLogin)
                    Using nextmanager = New WebServiceManager(targetVaultLogin)
                        Dim jobs = manager.JobService.GetJobsByDate(100000, New DateTime(2000, 1, 1))
                        For Each nextJob In jobs
                            ' Only jobs flagged as on site are moved.
                            If nextJob.IsOnSite = True Then
                                ' With OnlySpecifiedJobs off, every on-site job moves; otherwise
                                ' its type must match a listed name, ignoring case.
                                If Not jobRouter.OnlySpecifiedJobs OrElse jobRouter.JobNames.Any(Function(x) x.Name.ToUpper = nextJob.Typ.ToUpper) Then
                                    Dim typ As String = nextJob.Typ
                                    Dim jobDeleted As Boolean = False
                                    Dim jobParams As New List(Of JobParam)
                                    ' Type, description, priority and parameters are copied into
                                    ' local values before the delete, so the same data can rebuild
                                    ' the job at the target or back at the source.
                                    nextJob.ParamArray.ToList().ForEach(Sub(p)
                                                                            jobParams.Add(New JobParam() With {
                                                                                                               .Name = p.Name,
                                                                                                               .Val = p.Val
                                                                                                           }
                                                                                    )
                                                                        End Sub)
                                    Dim descr As String = nextJob.Descr
                                    Dim priority As Integer = nextJob.Priority
                                    Try
                                        manager.JobService.DeleteJobById(nextJob.Id)
                                        ' The flag records that the source job is gone, so the
                                        ' handler knows whether it must add the job back.
                                        jobDeleted = True
                                        nextmanager.JobService.AddJob(typ, descr, jobParams.ToArray, priority)

                                    Catch e As Exception

                                        If (jobDeleted = True) Then
                                            ' The restored job is added as a new entry in the
                                            ' source queue rather than being the original one.
                                            manager.JobService.AddJob(typ, descr, jobParams.ToArray, priority)
                                        End If

                                        ' Rethrowing ends the loops, so jobs and routers after the
                                        ' failing one are not routed in this run.
                                        Throw New Exception(
                                            $"Failed route job name {nextJob.Typ}, description {nextJob.Descr}"
                                        )

                                    End Try
                                End If
                            End If
                        Next
                    End Using
                End Using
            Next
        End Sub

#End Region

    End Class
End Namespace
