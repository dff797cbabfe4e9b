' Holds one key string also used by
' ExportPdf3dConfigurationKeys.StepFileOptionsApplicationProtocolType.
Namespace Constants
    Public Class ExportStpConfigurationKeys
        Public Const ApplicationProtocolType As String = "ApplicationProtocolType"
    End Class
End Namespace
