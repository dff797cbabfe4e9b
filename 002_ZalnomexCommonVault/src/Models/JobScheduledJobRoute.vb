' Scheduled job whose routing settings are stored as Object. Reading creates a default JobRouting
' when none is set, and it converts any other type through ToCommonConfiguration. Setting runs a
' non-null value through the same conversion. The base receives Scheduled.Job.Route as both name
' and description.
Imports PropertyChanged
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class JobScheduledJobRoute
    Inherits JobScheduledBase

    Private Property _jobRouting As Object

    Property JobRouting As Object
        Get
            If Me._jobRouting Is Nothing Then
                Me._jobRouting = New JobRouting()
            End If
            If Me._jobRouting IsNot Nothing AndAlso Not TypeOf (Me._jobRouting) Is JobRouting Then
                Me._jobRouting = ToCommonConfiguration(Me._jobRouting)
            End If
            Return Me._jobRouting
        End Get
        Set(value As Object)
            ' Comparing against the getter may first create a default JobRouting. Assigning
            ' Nothing clears the value until the next read recreates it.
            If Object.Equals(Me.JobRouting, value) Then Return
            Me._jobRouting = value
            If Me._jobRouting IsNot Nothing Then
                Me._jobRouting = ToCommonConfiguration(Me._jobRouting)
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New("Scheduled.Job.Route", "Scheduled.Job.Route")
    End Sub
End Class
End Namespace
