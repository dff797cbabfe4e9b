' Holds a single watermarker configuration name, equal to its member name.
Namespace Constants
    Public Class WatermarkerConfigurationNames
        Public Const WatermarkerBase As String = "WatermarkerBase"
    End Class
End Namespace
