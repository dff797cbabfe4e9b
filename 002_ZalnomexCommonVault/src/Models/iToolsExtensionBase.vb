' Abstract base for extensions, with three constructors that pass nothing, a name, or a name and
' description to the base configuration.
Imports Zalnomex.Common.Models

Namespace Models
    Public MustInherit Class iToolsExtensionBase
        Inherits ConfigurationBase

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(name As String, description As String)
            MyBase.New(name, description)
        End Sub

    End Class
End Namespace
