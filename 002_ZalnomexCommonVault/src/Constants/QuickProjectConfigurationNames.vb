' Holds one quick-project configuration name, equal to its member name.
Namespace Constants
    Public Class QuickProjectConfigurationNames

        Public Const QuickProjectFolder As String = "QuickProjectFolder"

    End Class

End Namespace
