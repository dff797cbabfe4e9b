Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.JobProcessor.Extensibility

Namespace Models
''' <summary>
''' Provides properties to uniquiely identify the job.
''' </summary>
Public Class JobProcessorJob
    Implements IJob

    ''' <summary>
    ''' Gets the ID of the job.
    ''' </summary>
    Public ReadOnly Property Id As Long Implements IJob.Id

    ''' <summary>
    ''' Gets the name of the Vault where the job is running.
    ''' </summary>
    Public ReadOnly Property VaultName As String Implements IJob.VaultName

    ''' <summary>
    ''' Gets the type of the job.
    ''' </summary>
    Public ReadOnly Property JobType As String Implements IJob.JobType

    ''' <summary>
    ''' Gets the description of the job.
    ''' </summary>
    Public ReadOnly Property Description As String Implements IJob.Description

    ''' <summary>
    ''' Gets the parameter dictionary of the job.
    ''' </summary>
    Public ReadOnly Property Params As Dictionary(Of String, String) Implements IJob.Params

    ''' <summary>
    ''' Gets the priority of the job.
    ''' </summary>
    Public ReadOnly Property Priority As Integer Implements IJob.Priority

    ''' <summary>
    ''' Stores every argument as given, with no null or range checks. The read-only properties can
    ''' only be set here, so the values are fixed after construction. Params keeps the caller's
    ''' dictionary reference, so later changes to that dictionary still show through this job.
    ''' </summary>
    Public Sub New(id As Long, vaultName As String, jobType As String, description As String, params As Dictionary(Of String, String), priority As Integer)
        Me.Id = id
        Me.VaultName = vaultName
        Me.JobType = jobType
        Me.Description = description
        Me.Params = params
        Me.Priority = priority
    End Sub
End Class
End Namespace
