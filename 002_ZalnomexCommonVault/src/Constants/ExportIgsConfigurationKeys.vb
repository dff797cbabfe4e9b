' Holds one key string and, in a second class, three geometry type strings; nothing here links the
' two.
Namespace Constants
    Public Class ExportIgsConfigurationKeys
        Public Const GeometryType As String = "GeometryType"
    End Class

    Public Class ExportIgsGeometryTypes
        Public Const Surfaces As String = "Surfaces"
        Public Const Solids As String = "Solids"
        Public Const Wireframe As String = "Wireframe"
    End Class
End Namespace
