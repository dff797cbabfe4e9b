' Holds the single computer configuration name as a string constant.
Namespace Constants
Public Class ComputerConfigurationNames
    Public Const ComputerBase As String = "ComputerBase"

End Class
End Namespace
