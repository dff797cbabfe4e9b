Namespace Constants
''' <summary> Namen der Konfigurationen </summary>
Public Class QuickProcessConfigurationNames

    ''' <summary>
    ''' Callers copy this value in when they are compiled, so rebuild them after changing it.
    ''' </summary>
    Public Const QuickProcess = "QuickProcess"

End Class
End Namespace
