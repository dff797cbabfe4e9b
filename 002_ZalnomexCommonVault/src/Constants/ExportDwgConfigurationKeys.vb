' Holds one key string, identical in value to ExportDxfConfigurationKeys.ExportAcadIniFile.
Namespace Constants
    Public Class ExportDwgConfigurationKeys
        Public Const ExportAcadIniFile As String = "Export_Acad_IniFile"
    End Class
End Namespace
