' Holds ten STL export setting keys, each value equal to its member name. Const values are
' embedded into referencing assemblies at compile time, so a changed value takes effect there only
' after those assemblies are rebuilt.
Namespace Constants
Public Class ExportStlConfigurationKeys
    Public Const OutputFileType As String = "OutputFileType"
    Public Const ExportUnits As String = "ExportUnits"
    Public Const ExportFileStructure As String = "ExportFileStructure"
    Public Const Resolution As String = "Resolution"
    Public Const SurfaceDeviation As String = "SurfaceDeviation"
    Public Const NormalDeviation As String = "NormalDeviation"
    Public Const MaxEdgeLength As String = "MaxEdgeLength"
    Public Const AspectRatio As String = "AspectRatio"
    Public Const AllowMoveMeshNode As String = "AllowMoveMeshNode"
    Public Const ExportColor As String = "ExportColor"

End Class
End Namespace
