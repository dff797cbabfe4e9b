' Records the last synchronization id applied for one user; the main constructor uses the user
' name as both name and display name.
Namespace Models
Public Class SynchronizationUser
    Inherits UserBase

    Public Property LastSynchronizedId As String

#Region "Constructors"
    Public Sub New(userName As String, lastSynchronizedId As String)
        MyBase.New(userName, userName)
        Me.LastSynchronizedId = lastSynchronizedId
    End Sub

    Public Sub New()
    End Sub
#End Region

End Class
End Namespace
