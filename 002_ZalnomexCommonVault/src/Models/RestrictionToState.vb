' Configuration entry whose base name is the fixed text "RestrictionToBase"; callers supply only
' the display name.
Namespace Models
Public Class RestrictionToState
    Inherits Common.Models.ConfigurationBase

#Region "Constructors"
    Public Sub New(displayName As String)
        MyBase.New("RestrictionToBase")
        Me.DisplayName = displayName
    End Sub
#End Region

End Class
End Namespace
