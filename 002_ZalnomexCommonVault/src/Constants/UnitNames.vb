Namespace Constants
''' <summary>aufzählung zur config </summary>
Public Class UnitNames

    ''' <summary>
    ''' The brackets are required because Each is a reserved Visual Basic keyword.
    ''' </summary>
    Public Const [Each] = "Each"
End Class
End Namespace
