' Name-value pair for a job, where the name goes through the base configuration and the value is
' kept as a plain string.
Imports Zalnomex.Common.Models

Namespace Models
    Public Class JobParameter
        Inherits ConfigurationBase

        Public Sub New()

        End Sub

        Public Sub New(ByVal name As String, ByVal value As String)
            MyBase.New(name)
            Me.Value = value
        End Sub

        Public Property Value As String
    End Class
End Namespace
