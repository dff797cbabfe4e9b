' Base user configuration. Its constructors take an explicit name or default it to "UserBase", and
' they set the display name after the base constructor runs.
Namespace Models
Public Class UserBase
    Inherits Common.Models.ConfigurationBase

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("UserBase")
        Me.DisplayName = displayName
    End Sub
#End Region

End Class
End Namespace
