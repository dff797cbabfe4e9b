' Wraps a command object with the selection types it accepts, a multi-select flag and a list
' position, and copies the command's names when constructed.
Imports Zalnomex.Common.Inventor.Enums

Namespace Models
    Public Class UserInputCommandEntity
        Private _Command As Object

        Public Property SupportedEntities As IEnumerable(Of UserInputSelectedObjectType)

        Public Property Command() As Object
            Get
                Return Me._Command
            End Get
            Set(ByVal value As Object)
                Me._Command = value
            End Set
        End Property

        Public Property MultiSelect As Boolean

        Public Property DisplayName As String
        Public Property InternalName As String
        Public Property DisplayIndex As Integer

        Sub New(ByVal command As Object, ByVal supportedEntities As IEnumerable(Of UserInputSelectedObjectType), Optional ByVal multiSelect As Boolean = True, Optional ByVal displayIndex As Integer = 0)
            Me.SupportedEntities = supportedEntities
            Me.Command = command
            Me.MultiSelect = multiSelect
            ' These are late-bound reads, so the command, set just above, must expose DisplayName
            ' and InternalName, and a null command fails here. The names are copied once and do
            ' not follow later changes to the command.
            Me.DisplayName = Me.Command.DisplayName
            Me.InternalName = Me.Command.InternalName
            Me.DisplayIndex = displayIndex
        End Sub
    End Class
End Namespace
