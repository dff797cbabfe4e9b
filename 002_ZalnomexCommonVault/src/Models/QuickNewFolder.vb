' Quick-new menu item for folders; it adds only constructors, one of which supplies the fixed
' QuickNewFolder name.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class QuickNewFolder
    Inherits QuickNewBase

    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("QuickNewFolder", displayName)
    End Sub

End Class
End Namespace
