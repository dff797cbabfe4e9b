' Abstract configuration base that adds a printer name for print settings.
Imports Zalnomex.Common.Models

Namespace Models
Public MustInherit Class PrintConfigurationBase
    Inherits ConfigurationBase

    Public Sub New(name As String, description As String)
        MyBase.New(name, description)
        ' Starts as an empty string rather than Nothing.
        Printer = ""
    End Sub

    Public Property Printer As String

End Class
End Namespace
