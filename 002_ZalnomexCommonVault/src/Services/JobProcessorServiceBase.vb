' Gives job processor handlers a common base that holds the job's configuration and its JobData,
' so a finished job can queue its follow-up jobs on the same entity through the VaultService that
' JobData carries.
Imports System.Runtime.InteropServices
Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.JobProcessing
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Extensibility.JobProcessor
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Services.VaultExplorer

Namespace Services

    Public MustInherit Class JobProcessorServiceBase

#Region "Properties"

        Public Property JobConfiguration As Object

        Public Property JobData As JobData

        ''' <summary>
        ''' Reads through JobData on each access, so JobData must be set before this is used, or the
        ''' access fails with a null reference.
        ''' </summary>
        Public ReadOnly Property VaultService As VaultService
            Get
                Return JobData.VaultService
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(newJobConfiguration As Object, newJobData As JobData)
            JobConfiguration = newJobConfiguration
            JobData = newJobData
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Queue Jobs After the Job Processor Job Comletes successfully on the Vault Server.
        ''' </summary>
        ''' <param name="parentFileId">This paramiter is used to pass parent Id and drill down the process 1 level at a time</param>
        Public Sub QueueJobsAfterJob(Optional ByVal parentFileId As Long = -1)
            ' Jobs is bound late on the configuration object, so the call works only if the
            ' runtime object exposes a Jobs member; the current job's parameters are passed on so
            ' the follow-up jobs inherit them.
            VaultService.QueueJobs(
                JobData.Entity.ToSingleArray(),
                DirectCast(JobConfiguration, Object).Jobs,
                JobData.Job.Params, -1, parentFileId, -1, -1, Nothing)
        End Sub

#End Region

    End Class

End Namespace
