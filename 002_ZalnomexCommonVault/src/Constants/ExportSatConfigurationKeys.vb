' Holds one key string, "ExportBodyNames", identical to its identifier.
Namespace Constants
    Public Class ExportSatConfigurationKeys
        Public Const ExportBodyNames As String = "ExportBodyNames"
    End Class
End Namespace
