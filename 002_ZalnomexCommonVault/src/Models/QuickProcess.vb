' Concrete quick-process menu item; its named constructor supplies the fixed QuickProcess name.
Namespace Models
Public Class QuickProcess
    Inherits QuickProcessBase

    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("QuickProcess", displayName)
    End Sub

End Class
End Namespace
