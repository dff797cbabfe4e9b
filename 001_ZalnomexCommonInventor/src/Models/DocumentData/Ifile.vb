' Models a file and the files it references as a tree. The document constructor sorts the root
' file by its path, then walks each file's referenced descriptors. It adds a child node for each
' one and goes deeper only where the referenced file is loaded. Exists is read from disk once, at
' construction.
Namespace Models.DocumentData
    Public Class Ifile
        Public Property FullName As String = String.Empty
        Public Property Exists As Boolean
        Public Property Type As Global.Inventor.DocumentTypeEnum = Global.Inventor.DocumentTypeEnum.kAssemblyDocumentObject
        Public Property Ifiles As New List(Of Ifile)

        Sub New(docFullName As String)
            Me.FullName = docFullName
            Me.Exists = IO.File.Exists(Me.FullName)

            ' The first matching case wins, and ToUpper makes the check case-insensitive. For
            ' example, "Bracket.Ipt" gives a part, and "x.step" falls to foreign model.
            Select Case True
                Case docFullName.ToUpper.EndsWith("IPT") : Me.Type = Global.Inventor.DocumentTypeEnum.kPartDocumentObject
                Case docFullName.ToUpper.EndsWith("IAM") : Me.Type = Global.Inventor.DocumentTypeEnum.kAssemblyDocumentObject
                Case docFullName.ToUpper.EndsWith("IPN") : Me.Type = Global.Inventor.DocumentTypeEnum.kPresentationDocumentObject
                Case docFullName.ToUpper.EndsWith("DWG") OrElse docFullName.ToUpper.EndsWith("IDW") : Me.Type = Global.Inventor.DocumentTypeEnum.kDrawingDocumentObject
                Case Else : Me.Type = Global.Inventor.DocumentTypeEnum.kForeignModelDocumentObject
            End Select
        End Sub

        Sub New(doc As Global.Inventor.Document)
            MyClass.New(doc.FullFileName)
            MyClass.BuildFileTree(doc.File, Me)
        End Sub

        ''' <summary>
        ''' Keeps the empty name and the assembly type default.
        ''' </summary>
        Sub New()
        End Sub


        Private Sub BuildFileTree(file As Global.Inventor.File, ByRef parentFile As Ifile)
            Dim files = file.ReferencedFileDescriptors

            For Each rfd As Global.Inventor.FileDescriptor In files
                Dim childFile As New Ifile(rfd.FullFileName)
                parentFile.Ifiles.Add(childFile)

                ' Each descriptor gets its own node, so a file used twice appears twice in the
                ' tree.
                If rfd.ReferencedFile IsNot Nothing Then MyClass.BuildFileTree(rfd.ReferencedFile, childFile)
            Next

        End Sub
    End Class
End Namespace
