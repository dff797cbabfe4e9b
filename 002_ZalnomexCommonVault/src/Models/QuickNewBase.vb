' Abstract menu item for quick-new entries. It holds a category, a numbering scheme name and a
' flag for editing properties.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public MustInherit Class QuickNewBase
    Inherits MenuItem

    ''' <summary>
    ''' Leaves the name and display name to MenuItem's parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name, displayName)
    End Sub

    Public Property Category As Cat
    Public Property NumberingSchemeName As String
    Public Property EditProperties As Boolean

End Class
End Namespace
