' Supplies the Vault tree control with its data. When the control asks for a node's children, the
' model hands back a VaultTreeReporter built on itself, and the reporter reads the owning
' control's top nodes and Configuration to find them. The model holds only the control reference
' given to its constructor.
Imports Zalnomex.Common.Vault.Services
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
    Public Class VaultTreeModel : Implements IVaultTreeModel
        Public Event RootContentLoading As EventHandler Implements IVaultTreeModel.RootContentLoading
        Public Event RootContentLoaded As EventHandler Implements IVaultTreeModel.RootContentLoaded
        Public Event NodesAdded As EventHandler(Of TreeRelationshipEventArgs) Implements IVaultTreeModel.NodesAdded
        Public Event EntitiesUpdated As EventHandler(Of EntitiesEventArgs) Implements IVaultTreeModel.EntitiesUpdated
        Public Event EntitiesRemoved As EventHandler(Of EntitiesEventArgs) Implements IVaultTreeModel.EntitiesRemoved
        Public Event NodesEntityReplaced As EventHandler(Of TreeNodeEntityReplacementEventArgs) Implements IVaultTreeModel.NodesEntityReplaced
        Public Event BeginUpdates As EventHandler Implements IVaultTreeModel.BeginUpdates
        Public Event EndUpdates As EventHandler Implements IVaultTreeModel.EndUpdates

        ''' <summary>
        ''' Every node reports as expandable, even one without children, because whether children
        ''' exist is only known once the reporter is asked; expanding a leaf just shows nothing.
        ''' </summary>
        Public Function CanExpand(nodeData As IVaultTreeNodeData) As Boolean? Implements IVaultTreeModel.CanExpand
            Return True
        End Function

        Public Async Function GetChildrenAsync(parent As IVaultTreeNodeData,
                                               depth As Integer,
                                               ct As Threading.CancellationToken
                                               ) As Task(Of IVaultTreeNodeRelationshipReporter) Implements IVaultTreeModel.GetChildrenAsync
            ' The parent, depth and token are not read here; a fresh reporter is created on the
            ' thread pool, and the real child lookup happens later in its GetChildren.
            Return Await Task.Run(Function() New VaultTreeReporter(Me))
        End Function
        ''' <summary>
        ''' The reporter reaches the control's TopNodes and Configuration through this property.
        ''' </summary>
        Public Property VaultTree As VaultTreeControl
        Public Sub New(vltTree As VaultTreeControl)
            Me.VaultTree = vltTree
        End Sub

    End Class
End Namespace
