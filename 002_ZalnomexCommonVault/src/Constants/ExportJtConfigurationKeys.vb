' Holds ten export key strings, most of which equal their identifiers.
Namespace Constants
    Public Class ExportJtConfigurationKeys
        ''' <summary>
        ''' These three values contain spaces that their identifiers lack, so they must be copied
        ''' verbatim.
        ''' </summary>
        Public Const WorkPlaneExport As String = "Work Plane Export"
        Public Const WorkAxesExport As String = "Work Axes Export"
        Public Const WorkPointExport As String = "Work Point Export"
        ''' <summary>
        ''' IncludeSketches and Version repeat the strings in ExportXtConfigurationKeys.
        ''' </summary>
        Public Const IncludeSketches As String = "IncludeSketches"
        Public Const Version As String = "Version"
        Public Const ConfigFileEnabled As String = "ConfigFileEnabled"
        Public Const ConfigFilePath As String = "ConfigFilePath"
        Public Const OutputFileType As String = "OutputFileType"
        Public Const XTBrep As String = "XTBrep"
        Public Const FileStructure As String = "FileStructure"


    End Class
End Namespace
