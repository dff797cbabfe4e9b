' Concrete action with the fixed name LifeCycleChangeActionCustomObject; its constructor only
' records the supplied display name.
Namespace Models
Public Class LifeCycleChangeActionCustomObject
    Inherits LifeCycleChangeActionBase

    Public Sub New(displayName As String)
        MyBase.New("LifeCycleChangeActionCustomObject")
        Me.DisplayName = displayName
    End Sub

End Class
End Namespace
