Imports Zalnomex.Common.Models

Namespace Models
    ''' <summary>
    ''' Base class for all computer classes
    ''' </summary>
    Public Class ComputerBase
        Inherits ConfigurationBase

        Public Sub New(displayName As String)
            ' The base always receives the fixed type name; the caller's name goes to DisplayName.
            MyBase.New("ComputerBase")
            Me.DisplayName = displayName
        End Sub
    End Class
End Namespace
