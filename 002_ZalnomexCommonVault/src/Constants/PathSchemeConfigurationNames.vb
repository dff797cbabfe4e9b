' Holds the single base path scheme configuration name as a constant.
Namespace Constants
Public Class PathSchemeConfigurationNames
    Public Const PathSchemeBase As String = "PathSchemeBase"
End Class
End Namespace
