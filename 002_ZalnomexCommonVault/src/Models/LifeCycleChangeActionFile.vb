' Concrete action with the fixed name LifeCycleChangeActionFile; its constructor only records the
' caller's display name.
Imports Zalnomex.Common.Models

Namespace Models
Public Class LifeCycleChangeActionFile
    Inherits LifeCycleChangeActionBase

    Public Sub New(displayName As String)
        MyBase.New("LifeCycleChangeActionFile")
        Me.DisplayName = displayName
    End Sub

End Class
End Namespace
