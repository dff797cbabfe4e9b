' Describes one BOM column: its header name, its source type, an optional Inventor property set id
' and an untyped value. By default it is an Inventor column named "Item".
Imports Zalnomex.Common.Inventor.Enums
Imports Zalnomex.Common.Inventor.Enums.Bom
Namespace Models.Bom
  Public Class BomColumn

#Region " Public Properties "

    Public Property Name As String = "Item"
    Public Property InventorPropertySetId As String
    Public Property Value = Nothing
    Public Property Type As ColumnType = ColumnType.Inventor

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(name As String, type As ColumnType)
      Me.Name = name
      Me.Type = type
    End Sub

    Public Sub New(name As String, type As ColumnType, inventorPropertySetId As String)
      Me.New(name, type)
      Me.InventorPropertySetId = inventorPropertySetId
    End Sub

#End Region

  End Class

End Namespace
