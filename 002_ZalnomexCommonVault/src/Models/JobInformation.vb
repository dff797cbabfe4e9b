' Wraps a Vault job and copies the queuing user's name from its parameter named QueuedByUserName.
' If no such parameter exists, the null-conditional leaves QueuedBy as Nothing.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class JobInformation
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property VaultJob As Job

        Public Sub New(job As Job)
            Me.VaultJob = job
            Me.QueuedBy = job.ParamArray.FirstOrDefault(Function(x) x.Name = "QueuedByUserName")?.Val
        End Sub

        Public Property QueuedBy As String
    End Class

End Namespace
