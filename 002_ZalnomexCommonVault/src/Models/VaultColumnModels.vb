' Supplies file and item attachment relations to the attachment-state base class. Each subclass
' builds a dictionary from a parent entity's master id to its attached file iterations and caches
' it. The first read queries VaultService with the base's SelectedEntities, ValidateState and
' ValidateRevision, and later reads reuse the cache until the setter replaces it.
' SupportedEntityClasses names the entity class each provider covers.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Utils

Namespace Models

    Public Class PropertyExtensionProviderAttachmentStateFile
        Inherits PropertyExtensionProviderAttachmentStateBase

        ''' <summary>
        ''' Holds the cache for the property below. Nothing means the relations have not been
        ''' fetched yet.
        ''' </summary>
        Private Property _attachmentRelationsGroupedByParentMasterId As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))

        Public Overrides Property AttachmentRelationsGroupedByParentMasterId As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))
            Get

                If _attachmentRelationsGroupedByParentMasterId Is Nothing Then
                    Dim attachmentRelations = VaultService.GetFileAttachmentRelations(Me.SelectedEntities, Me.ValidateState, Me.ValidateRevision)
                    ' ToDictionary requires each parent EntityMasterId among the returned
                    ' relations to be unique and throws on a duplicate key. Each stored value is
                    ' the relation's own Attachments list.
                    Me._attachmentRelationsGroupedByParentMasterId = attachmentRelations.ToDictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))(Function(x) x.Parent.EntityMasterId, Function(y) y.Attachments)
                End If

                Return _attachmentRelationsGroupedByParentMasterId

            End Get
            Set(value As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)))
                ' Assigning Nothing clears the cache, so the next read queries VaultService again.
                _attachmentRelationsGroupedByParentMasterId = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportedEntityClasses As String()
            Get
                Return {"FILE"}
            End Get
        End Property

    End Class

    Public Class PropertyExtensionProviderAttachmentStateItem
        Inherits PropertyExtensionProviderAttachmentStateBase

        Private Property _attachmentRelationsGroupedByParentMasterId As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))

        Public Overrides Property AttachmentRelationsGroupedByParentMasterId As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))
            Get


                If _attachmentRelationsGroupedByParentMasterId Is Nothing Then
                    ' The empty dictionary is cached before the checks. An empty selection or an
                    ' empty result is therefore remembered, and later reads return it without
                    ' calling VaultService.
                    Me._attachmentRelationsGroupedByParentMasterId = New Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))

                    If SelectedEntities.IsNullOrEmpty Then
                        Return Me._attachmentRelationsGroupedByParentMasterId
                    End If

                    Dim attachmentRelations = VaultService.GetItemAttachmentRelations(Me.SelectedEntities, Me.ValidateState, Me.ValidateRevision)

                    If attachmentRelations.IsNullOrEmpty Then
                        Return Me._attachmentRelationsGroupedByParentMasterId
                    End If

                    ' Replaces the empty placeholder. A duplicate parent EntityMasterId makes
                    ' ToDictionary throw here as well.
                    Me._attachmentRelationsGroupedByParentMasterId = attachmentRelations.ToDictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration))(Function(x) x.Parent.EntityMasterId, Function(y) y.Attachments)
                End If

                Return _attachmentRelationsGroupedByParentMasterId

            End Get
            Set(value As Dictionary(Of Long, List(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)))
                ' Assigning Nothing forces a fresh lookup on the next read, even after an earlier
                ' empty result.
                _attachmentRelationsGroupedByParentMasterId = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportedEntityClasses As String()
            Get
                Return {"ITEM"}
            End Get
        End Property

    End Class

End Namespace
