' Menu container whose queuer list is typed as plain objects. Reading always yields a collection
' and creates an empty one on demand. Every non-null assignment is passed through
' ToCommonConfigurations, and its result replaces the stored list.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class JobQueuerMenuContainer
    Inherits MenuContainer

    Private Property _jobQueuers As ObservableCollection(Of Object)

    Property JobQueuers As ObservableCollection(Of Object)
        Get
            If Me._jobQueuers Is Nothing Then Me._jobQueuers = New ObservableCollection(Of Object)
            Return Me._jobQueuers
        End Get
        Set(value As ObservableCollection(Of Object))
            ' Comparing against the getter may first create an empty list. Assigning Nothing
            ' clears the field, so the next read returns a fresh empty collection.
            If Object.Equals(Me.JobQueuers, value) Then Return
            Me._jobQueuers = value
            If Me._jobQueuers IsNot Nothing Then
                Me._jobQueuers = ToCommonConfigurations(Me._jobQueuers)
            End If
        End Set
    End Property
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub
End Class
End Namespace
