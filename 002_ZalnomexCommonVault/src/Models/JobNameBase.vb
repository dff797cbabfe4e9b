' Configuration with a name and optional description. The two-argument constructor sets the name
' through the base and then assigns Description.
Imports Zalnomex.Common.Models

Namespace Models

    Public Class JobNameBase
        Inherits ConfigurationBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)

        End Sub

        Public Sub New(ByVal name As String, ByVal description As String)
            Me.New(name)
            MyBase.Description = description
        End Sub
    End Class
End Namespace
