' Holds the key strings for DWG 3D export settings, each value matching its member name.
Namespace Constants
Public Class ExportDwg3dConfigurationKeys
    Public Const DwgVersion As String = "DwgVersion"
    Public Const Solid As String = "Solid"
    Public Const Surface As String = "Surface"
    Public Const Sketch As String = "Sketch"
End Class
End Namespace
