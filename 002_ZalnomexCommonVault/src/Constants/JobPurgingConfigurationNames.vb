' Holds the single job purging configuration name as a constant.
Namespace Constants
Public Class JobPurgingConfigurationNames
    Public Const JobPurging As String = "JobPurging"
End Class
End Namespace
