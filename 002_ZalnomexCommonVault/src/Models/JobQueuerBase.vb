' Menu item that holds an observable list of jobs; its base receives the fixed string
' JobQueuerBase and the caller's display name.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services


Namespace Models
Public Class JobQueuerBase
    Inherits MenuItem

    Property Jobs As New ObservableCollection(Of JobBase)

    Public Sub New(displayName As String)
        MyBase.New("JobQueuerBase", displayName)
    End Sub
End Class
End Namespace
