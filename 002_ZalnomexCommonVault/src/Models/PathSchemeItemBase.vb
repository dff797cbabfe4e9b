' Shared base for path scheme items, giving each one a fixed configuration name and a display
' name.
Imports Zalnomex.Common.Models

Namespace Models
Public MustInherit Class PathSchemeItemBase
    Inherits ConfigurationBase

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub

    ''' <summary>
    ''' Calls Clone late-bound on the instance through an Object variable instead of copying any
    ''' fields here.
    ''' </summary>
    Public Function Clone() As Object
        Dim klon As Object = Me
        klon.DisplayName = Me.DisplayName
        Return klon.Clone
    End Function

End Class
End Namespace
