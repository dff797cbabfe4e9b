Namespace Constants
''' <summary> Namen der Konfigurationen </summary>
Public Class UserConfigurationNames

    ''' <summary>
    ''' Other assemblies embed this literal when compiled, so editing it means rebuilding them.
    ''' </summary>
    Public Const UserBase = "UserBase"
End Class
End Namespace
