' Pairs a Vault entity with a color, and optionally with one property definition. The
' three-argument constructor chains to the two-argument one, which hands the entity to CellBase,
' and only then sets PropertyDefinition.
Imports System.Drawing
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports PropertyChanged

Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class CellColor
        Inherits CellBase

        Public Property Color As Color

        Public Sub New(entity As IEntity, color As Color)
            MyBase.New(entity)
            Me.Color = color
        End Sub

        ''' <summary>
        ''' The parameter name matches the property's name, so the assignment below needs Me to
        ''' reach the property.
        ''' </summary>
        Public Sub New(entity As IEntity, PropertyDefinition As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, color As Color)
            Me.New(entity, color)
            Me.PropertyDefinition = PropertyDefinition
        End Sub
    End Class
End Namespace
