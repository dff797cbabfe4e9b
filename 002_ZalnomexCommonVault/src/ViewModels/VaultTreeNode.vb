' Pairs a Vault entity with the tree node it sits under, so the tree can show the entity and the
' reporter can step from a node back to its parent.
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Namespace ViewModels
    Public Class VaultTreeNode
        Implements IVaultTreeNodeData

        Sub New(parent As IVaultTreeNodeData, ent As IEntity)
            mParentNodeData = parent
            mEntity = ent
        End Sub

        ''' <summary>
        ''' Both fields are set only in the constructor and exposed read-only, so a node never
        ''' changes after it is created.
        ''' </summary>
        Private mParentNodeData As IVaultTreeNodeData
        Private mEntity As IEntity
        ReadOnly Property ParentNodeData As IVaultTreeNodeData Implements IVaultTreeNodeData.ParentNodeData
            Get
                Return mParentNodeData
            End Get
        End Property

        ReadOnly Property Entity As IEntity Implements IVaultTreeNodeData.Entity
            Get
                Return mEntity
            End Get
        End Property
    End Class
End Namespace
