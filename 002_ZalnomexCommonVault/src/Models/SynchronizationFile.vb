' Synchronization configuration for a single Vault file. FileFullName derives the file's Vault
' path when read, returns Nothing when no file is set, and is left out of JSON.
Imports Newtonsoft.Json
Imports Zalnomex.Common.Vault.Utils
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public Class SynchronizationFile
    Inherits SynchronizationBase

    Public Property File As Connectivity.File

    <JsonIgnore()>
    Public ReadOnly Property FileFullName As String
        Get
            Return File?.ToFileIteration.ToVaultFullName
        End Get
    End Property

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("SynchronizationFile", displayName)
    End Sub
#End Region

End Class
End Namespace
