Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties

Namespace Models
    ''' <summary>
    ''' PropertyDefinition and PropertyValue stay Nothing unless set after construction.
    ''' </summary>
    Public MustInherit Class CellBase
        ''' <summary>
        ''' Set by the constructor, but the setter is public, so callers can replace the entity
        ''' later.
        ''' </summary>
        Public Property Entity As IEntity
        Public Property PropertyDefinition As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition
        ''' <summary>
        ''' Typed as Object, so it accepts any value and callers must cast it.
        ''' </summary>
        Public Property PropertyValue As Object

        ''' <summary>
        ''' Stores the argument as given with no check, so Entity may be Nothing.
        ''' </summary>
        Public Sub New(entity As IEntity)
            Me.Entity = entity
        End Sub

    End Class
End Namespace
