' Holds a BOM as a tree of rows under a top assembly path, with a flattened view of every row and
' a total quantity per file. AllRows walks the tree depth-first each time it is read. The default
' property TotalCountOf scans that flat list for rows with the same Vault master id and adds up
' their quantities. Rows below a subassembly are scaled by the ancestor quantities that GetParents
' collects, and that walk stops below the top assembly.
Imports Inventor
Imports Zalnomex.Common.Inventor.Enums
Imports Zalnomex.Common.Inventor.Utils

Namespace Models.Bom
  Public Class Bom

#Region " Public Properties "

    Public Property TopAssemblyFullName As String
    Public Property Rows As List(Of BomRow) = New List(Of BomRow)


    ''' <summary>
    ''' Example: a row with TotalQuantity "2" under a subassembly with ItemQuantity 3, which sits
    ''' directly under the top assembly, counts 2 * 3 = 6; a row directly under the top assembly
    ''' adds its ItemQuantity.
    ''' </summary>
    Default Public ReadOnly Property TotalCountOf(row As BomRow) As String
      Get

        Dim matchingRows = AllRows.Where(Function(x) x.FileInformation.File.MasterId = row.FileInformation.File.MasterId).ToArray

        Dim quantity As Double = 0

        For Each r In matchingRows

          If r.Parent IsNot Nothing AndAlso r.Parent.FilePath <> TopAssemblyFullName Then

            Dim parents As New List(Of BomRow)

            GetParents(r, parents)

            If parents.Any Then

              Dim rowQuantity As Double = 0

              If String.IsNullOrWhiteSpace(r.TotalQuantity) OrElse IsNumeric(r.TotalQuantity) Then
                rowQuantity = If(IsNumeric(r.TotalQuantity), CDbl(r.TotalQuantity), 0)
              Else

                ' For a value with units such as "2.5 mm", the last space is at position 4, so
                ' Substring(0, 4) gives "2.5 " and CDbl reads 2.5.
                Dim i As Integer = InStrRev(r.TotalQuantity, " ")

                rowQuantity = CDbl(r.TotalQuantity.Substring(0, i))

              End If

              For Each parentRow In parents
                ' Multiplying by a quantity of 1 changes nothing, so only larger ancestor
                ' quantities are applied.
                If parentRow.ItemQuantity > 1 Then
                  rowQuantity = rowQuantity * parentRow.ItemQuantity
                End If
              Next

              quantity = quantity + rowQuantity

            End If

          Else

            quantity = quantity + r.ItemQuantity

          End If

        Next

        Return quantity
      End Get

    End Property

    Private Property _allRows As List(Of BomRow)

    Public Property AllRows As List(Of BomRow)
      Get
        ' Rebuilt from Rows on every read, with each parent added before its children.
        _allRows = New List(Of BomRow)

        For Each r In Me.Rows

          GetAllRows(r, _allRows)

        Next

        Return _allRows
      End Get
      Set(value As List(Of BomRow))
        _allRows = value
      End Set
    End Property

    Public Property View As Enums.BomView

#End Region

#Region " Constructor "

    Public Sub New(view As Common.Inventor.Enums.BomView, topAssemblyFullName As String)
      Me.View = view
      Me.TopAssemblyFullName = topAssemblyFullName

    End Sub

#End Region

#Region " Public Methods "

    Public Sub GetParents(bomRow As BomRow, ByRef parents As List(Of BomRow))

      ' Stops at a row with no parent or whose parent is the top assembly, so the top assembly's
      ' own quantity is never collected.
      If bomRow.Parent IsNot Nothing AndAlso bomRow.Parent.FilePath <> TopAssemblyFullName Then
        parents.Add(bomRow.Parent)
        GetParents(bomRow.Parent, parents)
      End If

    End Sub

#End Region

#Region " Private Methods "

    Private Sub GetAllRows(row As BomRow, ByRef retRows As List(Of BomRow))

      retRows.Add(row)

      For Each childRow In row.ChildRows
        GetAllRows(childRow, retRows)
      Next

    End Sub

#End Region

  End Class

End Namespace
