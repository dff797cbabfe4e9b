' Plain data holders for a table cell and its column, where each column records an Inventor
' property type.
Imports Inventor

Namespace Models.DocumentData
    Public Class Cell
        Public Property Index As Integer
        Public Property Column As Column
        Public Property Value As String
        Public Property Edited As Boolean = False
    End Class

    Public Class Column
        Public Property Index As Integer
        Public Property Name As String
        ''' <summary>
        ''' Uses Inventor's property type enumeration, which is why the Inventor import is needed.
        ''' </summary>
        Public Property Type As PropertyTypeEnum
    End Class
End Namespace
