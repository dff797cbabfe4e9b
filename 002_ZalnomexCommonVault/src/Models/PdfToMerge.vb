' Pairs a PDF file path with five sort keys taken from an array.
Namespace Models

Public Class PdfToMerge

    Public Property FileFullName As String

    Public Property SortBy0 As String
    Public Property SortBy1 As String
    Public Property SortBy2 As String
    Public Property SortBy3 As String
    Public Property SortBy4 As String
    ''' <summary>
    ''' The array must hold at least five elements. Fewer throws IndexOutOfRangeException, Nothing
    ''' throws NullReferenceException, and elements past index 4 are ignored.
    ''' </summary>
    Public Sub New(_fname As String, sortby As String())
        FileFullName = _fname
        SortBy0 = sortby(0)
        SortBy1 = sortby(1)
        SortBy2 = sortby(2)
        SortBy3 = sortby(3)
        SortBy4 = sortby(4)
    End Sub
End Class
End Namespace
