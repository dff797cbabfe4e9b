' Holds a parts list style plus row and column lists, both created empty so items can be added at
' once.
Namespace Models.DocumentData
    Public Class PartsList
        Public Property Style As String = String.Empty
        Public Property Rows As List(Of Row) = New List(Of Row)
        Public Property Columns As List(Of Column) = New List(Of Column)


    End Class
End Namespace
