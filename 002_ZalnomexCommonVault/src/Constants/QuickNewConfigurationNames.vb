' Two quick-new configuration names, each equal to its member name.
Namespace Constants
    Public Class QuickNewConfigurationNames

        Public Const QuickNewFile As String = "QuickNewFile"
        Public Const QuickNewFolder As String = "QuickNewFolder"

    End Class
End Namespace
