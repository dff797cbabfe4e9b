' Holds the single computer group configuration name as a constant.
Namespace Constants
Public Class ComputerGroupConfigurationNames
    Public Const ComputerGroupBase As String = "ComputerGroupBase"

End Class
End Namespace
