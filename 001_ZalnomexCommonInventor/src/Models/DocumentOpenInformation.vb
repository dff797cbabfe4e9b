' Finds a document by full path among those already open in Inventor, optionally opens it, and
' records in WasOpen whether it was already open.
Namespace Models
    Public Class DocumentOpenInformation

        Public Property WasOpen() As Boolean

        Public Property Document() As Global.Inventor.Document

        Public Sub New(ByVal docFullName As String, ByVal openIfClosed As Boolean, ByVal openVisible As Boolean)
            For Each doc As Global.Inventor.Document In Services.InventorService.Instance.InventorApplication.Documents
                ' The comparison upper-cases both paths so case is ignored, and the first match
                ' wins.
                If doc.FullFileName.ToUpper() = docFullName.ToUpper() Then
                    Document = doc
                    WasOpen = True
                    Exit For
                End If
            Next
            ' If the document is not found and openIfClosed is False, Document stays Nothing and
            ' WasOpen stays False.
            If Document Is Nothing Then
                If openIfClosed Then
                    Document = Services.InventorService.Instance.InventorApplication.Documents.Open(docFullName, openVisible)
                    WasOpen = False
                End If
            End If
        End Sub
    End Class
End Namespace
