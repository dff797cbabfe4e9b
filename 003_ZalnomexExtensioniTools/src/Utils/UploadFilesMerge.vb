Imports System.IO

Namespace Global.Zalnomex.Models.ViewModels.UploadFiles.Utils
    ''' <summary>
    ''' Checks of the files a user adds from disc, before they are uploaded to the vault.
    ''' </summary>
    Public Class Merge

        ''' <summary>
        ''' The extensions of Inventor's part, assembly, presentation and drawing files, as in the
        ''' "Type: Inventor" condition list.
        ''' </summary>
        Private Shared ReadOnly InventorExtensions As String() = {".ipt", ".iam", ".ipn", ".idw"}

        ''' <summary>
        ''' True when any of the files is an Inventor file: such a file depends on Inventor to be
        ''' added with its references, so it may not be added from disc when the vault blocks
        ''' adding design files outside the CAD program.
        ''' </summary>
        Public Shared Function AddFromDiscFilesValidat_IsInventorDependent(fileNames As IEnumerable(Of String)) As Boolean
            Return fileNames.Any(Function(x) InventorExtensions.Contains(Path.GetExtension(x), StringComparer.OrdinalIgnoreCase))
        End Function

    End Class
End Namespace
