' Wraps one border name, set by the constructor.
Namespace Models

    Public Class Border
        Public Property Name As String = ""
        Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
