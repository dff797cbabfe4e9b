' Path scheme item that carries a Vault property definition. Its Clone builds a new item holding
' the same definition and the same display name.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class PathSchemeItemPropertyVault
    Inherits PathSchemeItemBase

    Public Sub New()
        MyBase.New("PathSchemeItemPropertyVault", "Vault property")
    End Sub

    Public Property PropertyDefinition As PropDef

    ''' <summary>
    ''' The name is always the constructor's fixed value, so only the definition and the display
    ''' name need copying.
    ''' </summary>
    Public Function Clone() As PathSchemeItemPropertyVault
        Return New PathSchemeItemPropertyVault() With {
            .PropertyDefinition = Me.PropertyDefinition,
            .DisplayName = Me.DisplayName
        }
    End Function

End Class
End Namespace
