' Reads the document referenced by the first drawing view on a sheet. It splits a trailing
' angle-bracket level-of-detail suffix off the path and records the referenced document type. A
' sheet with no views only sets FirstViewExist to False.
Imports Inventor
Imports Zalnomex.Common.Inventor.Services

Namespace Models
    Public Class DrawingFirstViewFileInformation
        Public Property DocumentType() As Global.Inventor.DocumentTypeEnum
        Public Property FileFullName() As String
        Public Property LevelOfDetalName() As String
        Public Property FirstViewExist() As Boolean

        Public Sub New(ByVal sheet As Sheet)
            ' Inventor collections are 1-based, so DrawingViews(1) is the first view.
            If sheet.DrawingViews.Count > 0 Then
                FirstViewExist = True
                FileFullName = sheet.DrawingViews(1).ReferencedDocumentDescriptor.FullDocumentName
                ' For "C:\a.iam<Master>" (length 16), InStrRev gives 9. The suffix becomes
                ' Substring(8, 8) = "<Master>", brackets included, and the path becomes
                ' Substring(0, 8) = "C:\a.iam".
                If FileFullName.EndsWith(">") Then
                    Dim num As Integer = InStrRev(FileFullName, "<")
                    LevelOfDetalName = FileFullName.Substring(num - 1, FileFullName.Length - (num - 1))
                    FileFullName = FileFullName.Substring(0, FileFullName.Length - (FileFullName.Length - (num - 1)))
                End If
                DocumentType = sheet.DrawingViews(1).ReferencedDocumentDescriptor.ReferencedDocumentType
            Else
                FirstViewExist = False
            End If
        End Sub
    End Class
End Namespace
