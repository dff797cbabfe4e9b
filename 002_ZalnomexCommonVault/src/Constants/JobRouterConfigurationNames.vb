' Holds the single job router configuration name as a constant.
Namespace Constants
Public Class JobRouterConfigurationNames
    Public Const JobRouter As String = "JobRouter"

End Class
End Namespace
