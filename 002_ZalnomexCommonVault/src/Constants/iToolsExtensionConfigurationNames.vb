' Holds one name string whose value equals its identifier, lowercase first letter included.
Namespace Constants
    Public Class iToolsExtensionConfigurationNames
        Public Const iToolsExtensionBase = "iToolsExtensionBase"
    End Class
End Namespace
