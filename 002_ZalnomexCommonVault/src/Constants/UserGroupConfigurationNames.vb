Namespace Constants
''' <summary> Namen der Konfigurationen </summary>
Public Class UserGroupConfigurationNames

    ''' <summary>
    ''' Consumers keep a compiled copy, so changing the value here alone won't update them.
    ''' </summary>
    Public Const UserGroupBase = "UserGroupBase"
End Class
End Namespace
