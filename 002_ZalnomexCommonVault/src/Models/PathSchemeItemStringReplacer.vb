' Path scheme item describing a replacement of the From text with the To text, together with how
' strings are compared. Clone copies all three settings plus the display name.
Namespace Models
Public Class PathSchemeItemStringReplacer
    Inherits PathSchemeItemBase

    Public Sub New()
        MyBase.New("PathSchemeItemStringReplacer", "String replacer")
        ' Defaults to Text, the Visual Basic case-insensitive comparison mode.
        CompareMethod = CompareMethod.Text
    End Sub

    Public Property From As String
    ''' <summary>
    ''' Bracketed because To is a Visual Basic keyword.
    ''' </summary>
    Public Property [To] As String
    Public Property CompareMethod As CompareMethod

    Public Function Clone() As PathSchemeItemStringReplacer
        Return New PathSchemeItemStringReplacer() With {
            .From = Me.From,
            .To = Me.To,
            .CompareMethod = Me.CompareMethod,
            .DisplayName = Me.DisplayName
        }
    End Function
End Class
End Namespace
