' Uppercase placeholder tokens wrapped in percent signs, the same delimiter style as
' JobParameterValues.EntityId.
Namespace Constants
    Public Class VaultVariableNames

        Public Const VaultDataServerNameVariableName As String = "%VAULTSERVERNAME%"
        Public Const VaultUserNameVariableName As String = "%VAULTUSERNAME%"
        Public Const VaultNameVariableName As String = "%VAULTNAME%"

    End Class
End Namespace
