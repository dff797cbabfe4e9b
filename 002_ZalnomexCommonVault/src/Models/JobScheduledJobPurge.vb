' Scheduled job whose purge settings are stored as Object. Reading creates a default JobPurging
' when none is set, and it converts any other type through ToCommonConfiguration. Setting runs a
' non-null value through the same conversion. The base receives Scheduled.Job.Purge as both name
' and description.
Imports PropertyChanged
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class JobScheduledJobPurge
    Inherits JobScheduledBase

    Private Property _jobPurging As Object

    Property JobPurging As Object
        Get
            If Me._jobPurging Is Nothing Then
                Me._jobPurging = New JobPurging()
            End If
            If Me._jobPurging IsNot Nothing AndAlso Not TypeOf (Me._jobPurging) Is JobPurging Then
                Me._jobPurging = ToCommonConfiguration(Me._jobPurging)
            End If
            Return Me._jobPurging
        End Get
        Set(value As Object)
            ' Comparing against the getter may first create a default JobPurging. Assigning
            ' Nothing clears the value until the next read recreates it.
            If Object.Equals(Me.JobPurging, value) Then Return
            Me._jobPurging = value
            If Me._jobPurging IsNot Nothing Then
                Me._jobPurging = ToCommonConfiguration(Me._jobPurging)
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New("Scheduled.Job.Purge", "Scheduled.Job.Purge")
    End Sub
End Class
End Namespace
