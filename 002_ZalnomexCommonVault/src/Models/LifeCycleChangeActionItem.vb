' Concrete action with the fixed name LifeCycleChangeActionItem that also carries its own
' ItemFileSyncronizationConfiguration instance, with change notification from the PropertyChanged
' weaver.
Imports PropertyChanged
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models

Namespace Models
<AddINotifyPropertyChangedInterface>
Public Class LifeCycleChangeActionItem
    Inherits LifeCycleChangeActionBase

    Property ItemFileSyncronizationConfiguration As New ItemFileSyncronizationConfiguration

    Public Sub New(displayName As String)
        MyBase.New("LifeCycleChangeActionItem")
        Me.DisplayName = displayName
    End Sub

End Class
End Namespace
