' Extends the common configuration service with shared events for list retrieval and configuration
' handoff, and adds a lookup that picks the job processor configurations belonging to one job.
Imports System.Windows
Imports Zalnomex.Common.Vault.Controls
Imports Zalnomex.Common.Vault.Windows
Imports Zalnomex.Common.Vault.Models

Namespace Services
    Partial Public Class ConfigurationService
        Inherits Zalnomex.Common.Services.ConfigurationService

        ''' <summary>
        ''' Shared events attach handlers to the class itself rather than to an instance, so every
        ''' subscriber receives each raise.
        ''' </summary>
        Public Shared Event OnGetQuickProjectsList As OnGetQuickProjectsListEventHandler
        Public Shared Event OnGetQuickNewsList As OnGetQuickNewsListEventHandler
        Public Shared Event OnGetQuickProcessesList As OnGetQuickProcessesListEventHandler
        Public Shared Event OnGetJobsList As OnGetJobsListEventHandler
        Public Shared Event OnGetJobsScheduledList As OnGetJobsScheduledListEventHandler

        Public Shared Event OnToCommonConfiguration As OnToCommonConfigurationEventHandler
        Public Shared Event OnToCommonConfigurationControls As OnToCommonConfigurationControlsEventHandler
        Public Shared Event OnToNewCommonConfiguration As OnToNewCommonConfigurationEventHandler

        Public Shared Function GetJobProcessorConfigurations(jobName As String, jobProcessorConfigurations As IEnumerable(Of Object)) As IEnumerable(Of Object)
            ' Each element is cast to JobProcessorBase, so an element of another type throws
            ' InvalidCastException; names compare ignoring case, so "Build" matches "BUILD", and
            ' ToArray collects matches immediately, yielding an empty array when none match.
            Dim junitConfigurations = (From jobConfig As JobProcessorBase In jobProcessorConfigurations
                Where String.Equals(jobName, jobConfig.JobName, StringComparison.OrdinalIgnoreCase)
                Select jobConfig).ToArray

            If (junitConfigurations Is Nothing) Then
                Throw New Exception($"No configuration for job: {jobName}")
            End If

            Return junitConfigurations
        End Function

    End Class

End Namespace
