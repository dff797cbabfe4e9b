' Wraps a Vault numbering-scheme code word for display in lists and pickers.
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class SchemeCodeWord
        Public CodeWord As CodeWord

        Sub New(codeWord As CodeWord)
            Me.CodeWord = codeWord
        End Sub

        Public Overrides Function ToString() As String
            ' Code "A" with description "Alpha" shows as "A - Alpha"; an empty or missing
            ' description shows just "A".
            If Not String.IsNullOrEmpty(CodeWord.Descr) Then
                Return CodeWord.Code & " - " & CodeWord.Descr
            Else
                Return CodeWord.Code
            End If
        End Function
    End Class
End Namespace
