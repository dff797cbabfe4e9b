Namespace Constants
''' <summary> Namen der Konfigurationen </summary>
Public Class RestrictionToStateConfigurationNames

    ''' <summary>
    ''' Referencing assemblies hold this string from their last build, so a change needs them
    ''' recompiled.
    ''' </summary>
    Public Const RestrictionToBase = "RestrictionToBase"

End Class
End Namespace
