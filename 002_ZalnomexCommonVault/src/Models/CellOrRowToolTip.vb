' Pairs a Vault entity with tooltip text, and optionally with one property definition. The
' three-argument constructor runs the two-argument one first, so the entity and tooltip are set
' before PropertyDefinition.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties

Namespace Models
    Public Class CellOrRowToolTip
        Inherits CellBase

        Public Property Tooltip As String

        Public Sub New(entity As IEntity, toolTip As String)
            MyBase.New(entity)
            Me.Tooltip = toolTip
        End Sub

        Public Sub New(entity As IEntity, PropertyDefinition As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition, toolTip As String)
            Me.New(entity, toolTip)
            Me.PropertyDefinition = PropertyDefinition
        End Sub

    End Class
End Namespace
