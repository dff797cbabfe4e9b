' Configuration base that passes its name and description straight to the shared
' ConfigurationBase.
Namespace Models

    Public Class iToolsExtensionConfigurationBase
        Inherits Zalnomex.Common.Models.ConfigurationBase

        Public Sub New(name As String, description As String)

            MyBase.New(name, description)

        End Sub

    End Class

End Namespace
