' Shared base for detach jobs. It adds its own condition lists, kept separate from any inherited
' ones, for the attachments involved.
Imports System.Collections.ObjectModel

Namespace Models
    Public Class JobProcessorDetachAttachmentFromItemFileBase
        Inherits JobProcessorBase

        Public Sub New(ByVal name As String, ByVal jobName As String)
            MyBase.New(name, jobName)
        End Sub

        Public Property AttachmentConditionLists As New ObservableCollection(Of ConditionList)
    End Class
End Namespace
