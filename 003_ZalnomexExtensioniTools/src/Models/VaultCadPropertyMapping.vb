' Wraps a Vault content-source property definition and splits its moniker at '!' into a property
' name and a document type id.
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class VaultCadPropertyMapping
        Public Property ContentSourcePropertyDefinition As CtntSrcPropDef
        Public Property PropertyName As String
        Public Property DocumentTypeId As String

        Public Sub New(contentSourcePropertyDefinition As CtntSrcPropDef)
            Me.ContentSourcePropertyDefinition = contentSourcePropertyDefinition
            Me.PropertyName = Me.ContentSourcePropertyDefinition.Moniker.Split("!"c)(0)
            ' Takes the second '!'-separated part; a moniker without '!' makes this index throw.
            Me.DocumentTypeId = Me.ContentSourcePropertyDefinition.Moniker.Split("!"c)(1)
        End Sub
    End Class
End Namespace
