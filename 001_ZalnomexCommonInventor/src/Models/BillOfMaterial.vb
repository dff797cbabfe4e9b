' Models a bill of materials for one top assembly, given by its full file name, as a tree of rows.
' The Vault parent record and a flat list of every row are both built on first read and then
' cached. ParentFileFullName and Rows must therefore be filled before those properties are read.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Imports Zalnomex.Common.Inventor.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services

Namespace Models
    Public Class BillOfMaterial

        Public Property AssemblyDrawings As New List(Of BillOfMaterialDrawing)
        Public Property BomView As BomView
        Public Property ParentFileFullName As String
        Public Property Rows As New List(Of BillOfMaterialRow)

        Private Property _parent As BillOfMaterialParent = Nothing

        ''' <summary>
        ''' The first read looks up the Vault file for ParentFileFullName through its work folder
        ''' and wraps it. Changing ParentFileFullName later does not refresh the cached parent.
        ''' </summary>
        Public Property Parent As BillOfMaterialParent
            Get
                If _parent Is Nothing Then
                    _parent = New BillOfMaterialParent(VaultService.Instance.GetVaultFileByWorkFolderName(ParentFileFullName))
                End If
                Return _parent
            End Get
            Set(value As BillOfMaterialParent)
                _parent = value
            End Set
        End Property

        Private Property _allBomRows As List(Of BillOfMaterialRow) = Nothing

        ''' <summary>
        ''' Flattens Rows depth-first, each row before its children: with Rows A (children B, C) and
        ''' D, the list is A, B, C, D. Rows added after the first read are missing until Nothing is
        ''' assigned.
        ''' </summary>
        Public Property AllRows As List(Of BillOfMaterialRow)
            Get
                If _allBomRows Is Nothing Then
                    _allBomRows = New List(Of BillOfMaterialRow)
                    For Each row In Rows
                        GetAllRows(row, _allBomRows)
                    Next
                End If
                Return _allBomRows
            End Get
            Set(value As List(Of BillOfMaterialRow))
                _allBomRows = value
            End Set
        End Property

        Public Sub New(view As BomView, topAssemblyFullName As String)
            BomView = view
            ParentFileFullName = topAssemblyFullName
        End Sub

        ''' <summary>
        ''' Collects a row's ancestors, nearest first. It stops at a row with no parent or at the
        ''' row whose file is the top assembly, which is not added.
        ''' </summary>
        Private Sub GetParents(bomRow As BillOfMaterialRow, ByRef parents As List(Of BillOfMaterialRow))
            If bomRow.Parent IsNot Nothing AndAlso bomRow.Parent.InventorData.FileFullName <> ParentFileFullName Then
                parents.Add(bomRow.Parent)
                GetParents(bomRow.Parent, parents)
            End If
        End Sub

        Private Sub GetAllRows(row As BillOfMaterialRow, ByRef retRows As List(Of BillOfMaterialRow))
            retRows.Add(row)
            For Each childRow In row.Children
                GetAllRows(childRow, retRows)
            Next
        End Sub

    End Class

End Namespace
