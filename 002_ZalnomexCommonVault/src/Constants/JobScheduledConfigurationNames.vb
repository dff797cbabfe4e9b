' Scheduled configuration names whose text matches JobNames.ScheduledJobRoute and
' JobNames.ScheduledJobPurge.
Namespace Constants
    Public Class JobScheduledConfigurationNames

        Public Const JobRoute As String = "Scheduled.Job.Route"
        Public Const JobPurge As String = "Scheduled.Job.Purge"

    End Class
End Namespace
