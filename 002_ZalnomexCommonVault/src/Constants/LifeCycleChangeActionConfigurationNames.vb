' Four lifecycle change action configuration names, each equal to its member name.
Namespace Constants
    Public Class LifeCycleChangeActionConfigurationNames
        ''' <summary>
        ''' The base name sits alongside the Item, File and CustomObject variants.
        ''' </summary>
        Public Const LifeCycleChangeActionBase As String = "LifeCycleChangeActionBase"
        Public Const LifeCycleChangeActionItem As String = "LifeCycleChangeActionItem"
        Public Const LifeCycleChangeActionFile As String = "LifeCycleChangeActionFile"
        Public Const LifeCycleChangeActionCustomObject As String = "LifeCycleChangeActionCustomObject"

    End Class

End Namespace
