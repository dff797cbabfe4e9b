' Holds two key strings shared verbatim with ExportJtConfigurationKeys.
Namespace Constants
    Public Class ExportXtConfigurationKeys
        Public Const IncludeSketches As String = "IncludeSketches"
        Public Const Version As String = "Version"
    End Class
End Namespace
