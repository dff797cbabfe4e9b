' Folder variant of the file uses filter, adding link inclusion and a recursion depth that starts
' at 0, under the base name "UsesFilterFolder".
Namespace Models
Public Class UsesFilterFolder
    Inherits UsesFilterFile

    Public Property IncludeLinks As Boolean

    Public Property NumberOfLevelsRecurse As Integer = 0

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("UsesFilterFolder", displayName)
    End Sub
#End Region
End Class
End Namespace
