' Works out which kind of save is happening from Inventor's save context. It reads the top-level
' document, the save-copy flag and the offered file types, then sets SaveType and the file
' extension.
Imports Inventor

Namespace Models
    Public Class OnSaveAs

        Public Property Document() As Global.Inventor.Document
        Public Property SaveType() As Global.Zalnomex.Common.Enums.SaveType
        Public Property Extension() As String

        Public Sub New(ByVal saveCopyAs As Boolean, ByVal context As NameValueMap, ByVal fileTypes As String())
            ' A missing key or a value of another type leaves Document as Nothing.
            Try
                Document = DirectCast(context("TopLevelDocument"), Global.Inventor.Document)
            Catch ex As Exception
                Document = Nothing
            End Try

            ' The first true case wins. A previously saved document that is not being copied gives
            ' Save, and any copy gives SaveCopyAs. A never-saved document gives SaveAs, and no
            ' document gives New.
            Select Case True
                Case Document IsNot Nothing AndAlso Document.FileSaveCounter > 0 AndAlso Not saveCopyAs
                    SaveType = Global.Zalnomex.Common.Enums.SaveType.Save
                Case saveCopyAs
                    SaveType = Global.Zalnomex.Common.Enums.SaveType.SaveCopyAs
                Case Document IsNot Nothing
                    SaveType = Global.Zalnomex.Common.Enums.SaveType.SaveAs
                Case Else
                    SaveType = Global.Zalnomex.Common.Enums.SaveType.[New]
            End Select

            If Document IsNot Nothing Then
                Extension = Services.InventorService.Instance.GetDocumentExtension(Document)
            Else
                ' Only the first file type is used. For "*.ipt", idx is 1, which as a 0-based
                ' start skips the asterisk, so Substring gives ".ipt".
                Dim idx As Integer = InStrRev(fileTypes.First(), "*")
                Extension = System.IO.Path.GetExtension(fileTypes.First().Substring(idx, fileTypes.First().Length - idx))
            End If

        End Sub
    End Class
End Namespace
