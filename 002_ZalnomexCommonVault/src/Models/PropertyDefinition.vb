' Wraps a Vault property definition as a configuration named after that definition's display name.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Models

Namespace Models
Public Class PropertyDefinition
    Inherits ConfigurationBase

    Public Sub New(propertyDefinition As PropDef)
        ' DispName is read first, so a Nothing argument throws before anything is stored.
        MyBase.New(propertyDefinition.DispName)
        Me.PropertyDefinition = propertyDefinition
    End Sub

    Public Property PropertyDefinition As PropDef

End Class
End Namespace
