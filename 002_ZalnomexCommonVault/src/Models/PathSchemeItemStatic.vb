' Path scheme item holding fixed text. Clone returns a new item carrying the same text and display
' name.
Namespace Models
Public Class PathSchemeItemStatic
    Inherits PathSchemeItemBase

    Public Sub New()
        MyBase.New("PathSchemeItemStatic", "Static")
    End Sub

    ''' <summary>
    ''' Not initialised, so it stays Nothing until it is set.
    ''' </summary>
    Public Property StaticText As String

    Public Function Clone() As PathSchemeItemStatic
        Return New PathSchemeItemStatic() With {
            .StaticText = Me.StaticText,
            .DisplayName = Me.DisplayName
        }
    End Function

End Class
End Namespace
