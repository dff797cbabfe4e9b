' Holds a single naming scheme configuration name, equal to its member name.
Namespace Constants
    Public Class NamingSchemeConfigurationNames
        Public Const NamingSchemeBase As String = "NamingSchemeBase"

    End Class

End Namespace
