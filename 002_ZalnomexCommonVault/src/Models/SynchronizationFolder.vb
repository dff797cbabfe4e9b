' Synchronization configuration for one Vault folder; the display-name constructor fixes the base
' name to "SynchronizationFolder".
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public Class SynchronizationFolder
    Inherits SynchronizationBase

    Public Property Folder As Connectivity.Folder

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("SynchronizationFolder", displayName)
    End Sub
#End Region

End Class
End Namespace
