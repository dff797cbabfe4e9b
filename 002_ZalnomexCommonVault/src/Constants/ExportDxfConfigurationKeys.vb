' Holds one key string, identical in value to ExportDwgConfigurationKeys.ExportAcadIniFile.
Namespace Constants
    Public Class ExportDxfConfigurationKeys
        Public Const ExportAcadIniFile As String = "Export_Acad_IniFile"
    End Class
End Namespace
