' Finds the children of one tree node in Vault, choosing the lookup by the entity's class: file
' references, item BOM rows or subfolders. A null parent returns the control's top nodes
' unchanged. Any other parent has each result wrapped in a VaultTreeNode that points back at it.
' The control's Configuration sets the direction: with Reverse on, files and folders show what
' contains them rather than what they contain.
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Interfaces
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Utils

Namespace ViewModels
    Public Class VaultTreeReporter
        Implements IVaultTreeNodeRelationshipReporter


        Sub New(vltTreeModel As VaultTreeModel)

            Me.VaultTreeModel = vltTreeModel
        End Sub
        Public Property VaultService As VaultService = VaultService.Instance
        Public Property VaultTreeModel As VaultTreeModel
        Public Function GetChildren(parent As IVaultTreeNodeData) As IEnumerable(Of IVaultTreeNodeData) Implements IVaultTreeNodeRelationshipReporter.GetChildren

            If parent Is Nothing Then
                Return VaultTreeModel.VaultTree.TopNodes
            End If
            Dim nodeList As IList(Of VaultTreeNode) = New List(Of VaultTreeNode)
            ' Entity classes other than FILE, ITEM and FLDR match no case and give an empty array,
            ' as do the branches that leave early.
            Select Case parent.Entity.EntityClass.ServerId
                Case "FILE"
                    If VaultTreeModel.VaultTree.Configuration.Reverse Then
                        ' Reverse mode lists the files that use this one, always at their latest
                        ' version, whatever VersionGathering is configured.
                        For Each fi As FileIteration In VaultService.GetFileParents(parent.Entity.EntityIterationId.ToSingleArray, True, False, VersionGatheringOption.Latest)
                            Dim n = New VaultTreeNode(parent, fi)
                            nodeList.Add(n)
                        Next
                    Else
                        ' Forward mode asks FileRelations for the children of this exact iteration
                        ' id, gathered with the control's configured version option.
                        Dim fileRelationMgr As New FileRelations(parent.Entity, VaultTreeModel.VaultTree.Configuration.VersionGathering)
                        For Each fiChild As FileIteration In fileRelationMgr.ChildrenByParentId(parent.Entity.EntityIterationId)
                            Dim child As New VaultTreeNode(parent, fiChild)
                            nodeList.Add(child)
                        Next
                    End If
                Case "ITEM"
                    ' No BOM associations for the item iteration means no child rows, so the node
                    ' stays empty.
                    Dim itemAssocs() = VaultService.Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds({parent.Entity.EntityIterationId}, False)
                    If (itemAssocs Is Nothing OrElse Not itemAssocs.Any) Then
                        Exit Select
                    End If
                    ' Each association's CldItemID is looked up in one batch, and only the
                    ' returned revisions become nodes; the dictionary keys are not used.
                    Dim items As IDictionary(Of Long, ItemRevision) =
                        VaultService.Connection.ItemManager.GetItemsByIterationId(
                            itemAssocs.Select(Function(c) c.CldItemID).ToArray)
                    If items Is Nothing Then
                        Exit Select
                    End If
                    For Each i In items
                        nodeList.Add(New VaultTreeNode(parent, i.Value))
                    Next

                Case "FLDR"
                    If VaultTreeModel.VaultTree.Configuration.Reverse Then
                        ' A folder has at most one parent, so reverse mode yields at most one
                        ' node; a ParentId of -1 gives no node.
                        Dim parentId = CType(parent.Entity, Folder).ParentId
                        If parentId <> -1 Then
                            Dim vaultFolder = VaultService.Connection.FolderManager.GetFoldersByIds(parentId.ToSingleArray).Values.First
                            Dim n = New VaultTreeNode(parent, vaultFolder)
                            nodeList.Add(n)
                        End If
                    Else
                        Dim fldr = VaultService.Connection.FolderManager.GetChildFolders(
                                DirectCast(parent.Entity, Folder),
                                False,
                                False
                                )
                        ' A null result from GetChildFolders is treated the same as no subfolders.
                        If fldr IsNot Nothing Then
                            For Each fld In fldr
                                nodeList.Add(New VaultTreeNode(parent, fld))
                            Next
                        End If
                    End If
            End Select
            ' Copying to an array gives the caller a fixed result; it is empty when no case added
            ' anything.
            Return nodeList.ToArray
        End Function

    End Class
End Namespace
