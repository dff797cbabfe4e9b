Namespace Utils
    ''' <summary>
    ''' Operator of a search condition: the code the server's search takes and the text the user
    ''' sees. Codes: 1 contains, 3 is exactly, 5 is not empty.
    ''' </summary>
    Public Class SearchConditionValidator

        Public Shared ReadOnly Property CONTAINS As New SearchConditionValidator(1, "contains")

        ''' <summary>
        ''' Used for exact name matches, such as the custom object name condition.
        ''' </summary>
        Public Shared ReadOnly Property IS_EXACTLY As New SearchConditionValidator(3, "is exactly")

        Public Shared ReadOnly Property IS_NOT_EMPTY As New SearchConditionValidator(5, "is not empty")

        Public Property Code As Long

        Public Property DisplayName As String

        Public Sub New()
        End Sub

        Public Sub New(code As Long, displayName As String)
            Me.Code = code
            Me.DisplayName = displayName
        End Sub

        ''' <summary>
        ''' The validator with this code; throws for a code no validator has.
        ''' </summary>
        Public Shared Function GetCondition(code As Long) As SearchConditionValidator
            Return {CONTAINS, IS_EXACTLY, IS_NOT_EMPTY}.First(Function(x) x.Code = code)
        End Function

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class
End Namespace
