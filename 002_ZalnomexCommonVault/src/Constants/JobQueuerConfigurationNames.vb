' Holds a single configuration name, whose value equals its member name.
Namespace Constants
    Public Class JobQueuerConfigurationNames

        Public Const JobQueuerBase As String = "JobQueuerBase"

    End Class

End Namespace
