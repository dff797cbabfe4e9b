' Holds the single job group configuration name as a constant.
Namespace Constants
Public Class JobGroupConfigurationNames
    Public Const JobGroup As String = "JobGroup"
End Class
End Namespace
