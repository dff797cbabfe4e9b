' Base for a Vault property extension provider that adds one boolean property per attachment type,
' telling whether an entity has an attachment whose name ends with that type's system name. The
' constructor builds these definitions from Enums.Iterators.AttachmentTypes and indexes them by
' system name, and GetCustomPropertyDefinitions hands them to Vault. Derived classes supply the
' supported entity classes and the attachment map keyed by parent master id. The map must be
' filled before Vault asks for values, because PreGetPropertyValues reads it for every entity and
' requested definition.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Interfaces
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services

Namespace Models
    Public MustInherit Class PropertyExtensionProviderAttachmentStateBase
        Implements IPropertyExtensionProvider

        ''' <summary>
        ''' Always returns the shared VaultService singleton rather than holding its own reference.
        ''' </summary>
        Public ReadOnly Property VaultService As Services.VaultService
            Get
                Return Services.VaultService.Instance
            End Get
        End Property

        ''' <summary>
        ''' Selection and validation flags are stored by LoadAttachmentRelations for derived
        ''' classes; the base logic here does not read them.
        ''' </summary>
        Friend Property SelectedEntities As IEnumerable(Of IEntity)
        Friend Property ValidateState As Boolean
        Friend Property ValidateRevision As Boolean

        ''' <summary>
        ''' Maps a parent entity's master id to its attachment file iterations; derived classes own
        ''' the storage and are expected to fill it.
        ''' </summary>
        MustOverride Property AttachmentRelationsGroupedByParentMasterId As Dictionary(Of Long, List(Of FileIteration))

        ''' <summary>
        ''' The base resets the map to Nothing and records the inputs; an override must populate the
        ''' map afterwards, since PreGetPropertyValues calls ContainsKey on it.
        ''' </summary>
        Public Overridable Sub LoadAttachmentRelations(selectedEntities As IEnumerable(Of IEntity), validateState As Boolean, validateRevision As Boolean)
            AttachmentRelationsGroupedByParentMasterId = Nothing
            Me.SelectedEntities = selectedEntities
            Me.ValidateState = validateState
            Me.ValidateRevision = validateRevision

            If selectedEntities.IsNullOrEmpty() Then Return
        End Sub

        Public Property PropertyDefinitions As New List(Of Properties.PropertyDefinition)
        Public Property PropertyDefinitionsGroupedBySystemName As New Dictionary(Of String, Properties.PropertyDefinition)

        ''' <summary>
        ''' Derived classes decide which entity classes Vault routes to this provider.
        ''' </summary>
        MustOverride ReadOnly Property SupportedEntityClasses As String() Implements IPropertyExtensionProvider.SupportedEntityClasses

        Sub New()
            For Each attachmentType As AttachmentType In Enums.Iterators.AttachmentTypes
                ' Each definition takes the enum value's text as its system name, is boolean with
                ' default False, and is labelled "Has " followed by that value.
                PropertyDefinitions.Add(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition(attachmentType.ToString()) With {.DataType = Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition.PropertyDataType.Bool, .DefaultValue = False, .DisplayName = String.Format("Has {0}", attachmentType)})
            Next
            ' ToDictionary throws if two definitions share a system name, so the enum texts must
            ' be distinct.
            PropertyDefinitionsGroupedBySystemName = PropertyDefinitions.ToDictionary(Function(x) x.SystemName, Function(y) y)
        End Sub


        Public Overridable Sub DecoratePropertyDefinitions(vltConn As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection, existingPropDefs As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary) Implements Autodesk.DataManagement.Client.Framework.Vault.Interfaces.IPropertyExtensionProvider.DecoratePropertyDefinitions
        End Sub

        Public Overridable Sub PreGetPropertyValues(vltConn As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection, entities As System.Collections.Generic.IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity), propDefs As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary, resultValues As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyValues, settings As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyValueSettings) Implements Autodesk.DataManagement.Client.Framework.Vault.Interfaces.IPropertyExtensionProvider.PreGetPropertyValues
            For Each ent As IEntity In entities
                For Each propDef As Properties.PropertyDefinition In propDefs.Values

                    ' Only definitions created by this provider are answered; any other requested
                    ' definition is left for other providers.
                    If PropertyDefinitionsGroupedBySystemName.ContainsKey(propDef.SystemName) Then

                        Dim attachments As List(Of FileIteration) = New List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)
                        ' An entity with no entry keeps the empty list, so every attachment
                        ' property for it resolves to False.
                        If AttachmentRelationsGroupedByParentMasterId.ContainsKey(ent.EntityMasterId) Then attachments = AttachmentRelationsGroupedByParentMasterId(ent.EntityMasterId)
                        ' The test is a case-insensitive suffix match on the attachment name: with
                        ' system name "PDF", an attachment "part1.pdf" upper-cases to "PART1.PDF",
                        ' which ends with "PDF", so the value is True.
                        resultValues.SetValue(New PropertyValue(ent, PropertyDefinitionsGroupedBySystemName(propDef.SystemName), attachments.Any(Function(x) x.EntityName.ToUpper.EndsWith(propDef.SystemName.ToUpper)))
                        )
                    End If
                Next
            Next

        End Sub

        Public Overridable Sub PostGetPropertyValues(vltConn As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection, entities As System.Collections.Generic.IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity), propDefs As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary, resultValues As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyValues, settings As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyValueSettings) Implements Autodesk.DataManagement.Client.Framework.Vault.Interfaces.IPropertyExtensionProvider.PostGetPropertyValues

        End Sub

        Public Overridable Function GetCustomPropertyDefinitions(vltConn As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection, existingPropDefs As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinition) Implements Autodesk.DataManagement.Client.Framework.Vault.Interfaces.IPropertyExtensionProvider.GetCustomPropertyDefinitions
            ' Returns a new array built from the list, so callers do not receive the list itself.
            Return PropertyDefinitions.ToArray
        End Function
    End Class
End Namespace
