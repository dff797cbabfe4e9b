' Holds one key string whose value equals its identifier, lowercase first letter included.
Namespace Constants
    Public Class iLogicRuleArgumentKeys
        Public Const iLogicRuleArguments As String = "iLogicRuleArguments"
    End Class
End Namespace
