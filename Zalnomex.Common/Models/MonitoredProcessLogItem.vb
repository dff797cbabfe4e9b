Imports Zalnomex.Common.Enums

Namespace Models
    ''' <summary>
    ''' One line of a batch log: the state of the step, the process that wrote it and the message.
    ''' </summary>
    Public Class MonitoredProcessLogItem

        Public Property ProcessState As ProcessState
        Public Property ProcessId As Integer
        Public Property Message As String

        Public Sub New(processState As ProcessState, processId As Integer, message As String)
            Me.ProcessState = processState
            Me.ProcessId = processId
            Me.Message = message
        End Sub

        ''' <summary>
        ''' The text a plain list shows, for example "Err [4711] Stop batch".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"{ProcessState} [{ProcessId}] {Message}"
        End Function
    End Class
End Namespace
