' Path scheme item that selects one PathSchemeItemVariableType value. Clone produces a new item
' with the same type and display name.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class PathSchemeItemVariable
    Inherits PathSchemeItemBase

    Public Sub New()
        MyBase.New("PathSchemeItemVariable", "Variable")
    End Sub

    ''' <summary>
    ''' Keeps the enum's default value until it is assigned.
    ''' </summary>
    Public Property VariableType As PathSchemeItemVariableType

    Public Function Clone() As PathSchemeItemVariable
        Return New PathSchemeItemVariable() With {
            .VariableType = Me.VariableType,
            .DisplayName = Me.DisplayName
        }
    End Function

End Class
End Namespace
