' Holds the single job purger configuration name as a constant.
Namespace Constants
Public Class JobPurgerConfigurationNames
    Public Const JobPurger As String = "JobPurger"
End Class
End Namespace
