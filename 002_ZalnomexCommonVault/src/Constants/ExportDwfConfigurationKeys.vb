' Holds three underscore-separated key strings; identifiers drop the underscores but the values
' keep them.
Namespace Constants
    Public Class ExportDwfConfigurationKeys
        Public Const LaunchViewer As String = "Launch_Viewer"
        Public Const PublishMode As String = "Publish_Mode"
        Public Const PublishAllSheets As String = "Publish_All_Sheets"
    End Class
End Namespace
