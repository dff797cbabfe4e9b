' Holds the single job routing configuration name as a constant.
Namespace Constants
Public Class JobRoutingConfigurationNames
    Public Const JobRouting As String = "JobRouting"

End Class
End Namespace
