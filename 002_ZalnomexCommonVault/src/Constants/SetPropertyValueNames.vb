' Fixed keyword strings. The multi-word ones contain spaces that exact matching must include.
Namespace Constants
    Public Class SetPropertyValueNames
        Public Const CurrentDateShort As String = "Current Date Short"
        Public Const CurrentDateLong As String = "Current Date Long"
        Public Const User As String = "User"
        Public Const Reset As String = "Reset"
        Public Const SetBlank As String = "Set Blank"
    End Class

End Namespace
