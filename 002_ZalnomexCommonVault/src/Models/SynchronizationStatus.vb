' Tracks the state of one synchronization schema: its parent schema id, the last synchronized id,
' per-user records and shutdown script entries. Both lists start empty.
Imports System.Collections.Generic

Namespace Models
Public Class SynchronizationStatus
    Inherits Common.Models.ConfigurationBase


    Public Property ParentSynchronizationSchemaId As String

    Public Property LastSynchronizedId As String

    Public Property IsSynchronizedForWindowsUsers As List(Of SynchronizationUser) = New List(Of SynchronizationUser)

    Public Property ShutDownScripts As List(Of String) = New List(Of String)

#Region "Constructors"
    Public Sub New(synchronizationBase As SynchronizationBase)
        ' Chains to the parameterless constructor so the base name is set before the parent id is
        ' copied; a Nothing argument throws here.
        Me.New
        ParentSynchronizationSchemaId = synchronizationBase.Id
    End Sub

    Public Sub New()
        MyBase.New("SynchronizationStatus")
    End Sub
#End Region

End Class
End Namespace
