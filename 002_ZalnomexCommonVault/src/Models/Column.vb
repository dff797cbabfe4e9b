' Holds a column's display name and whether the column sorts; ToString returns the name, so lists
' and combo boxes display it directly.
Namespace Models
    Public Class Column
        Public Property Name As String = String.Empty
        Public Property SortBy As Boolean = False

        Sub New(name As String, Optional sortBy As Boolean = False)
            Me.Name = name
            Me.SortBy = sortBy
        End Sub

        ''' <summary>
        ''' The one-argument form delegates to the full constructor with sorting off.
        ''' </summary>
        Sub New(name As String)
            Me.New(name, False)
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
    End Class
End Namespace
