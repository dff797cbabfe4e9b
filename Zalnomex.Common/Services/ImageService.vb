Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils

Namespace Services
    ''' <summary>
    ''' Thumbnails, icons chosen by the user and the shell icons of file types.
    ''' </summary>
    Public Class ImageService

        ''' <summary>
        ''' A stored thumbnail (image bytes or an image) drawn at the given size; Nothing when the
        ''' value holds no readable image.
        ''' </summary>
        Public Shared Function ThumbnailToImage(thumbnail As Object, width As Integer, height As Integer) As Image
            If TypeOf thumbnail Is Image Then Return New Bitmap(DirectCast(thumbnail, Image), width, height)
            If TypeOf thumbnail Is Byte() Then
                Try
                    Return DirectCast(thumbnail, Byte()).ToImage(width, height)
                Catch ex As ArgumentException
                    ' The bytes are no image format the drawing library reads.
                    Return Nothing
                End Try
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Asks the user for an image or icon file and returns it as 16x16 PNG bytes; the current
        ''' icon when the dialog is cancelled.
        ''' </summary>
        Public Shared Function BrowseForIcon(currentIcon As Byte()) As Byte()
            Using dialog As New OpenFileDialog With {
                .Filter = "Images (*.png;*.bmp;*.jpg;*.gif;*.ico)|*.png;*.bmp;*.jpg;*.gif;*.ico",
                .Multiselect = False
            }
                If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return currentIcon
                Using source = If(Path.GetExtension(dialog.FileName).Equals(".ico", StringComparison.OrdinalIgnoreCase),
                                  New Icon(dialog.FileName, 16, 16).ToBitmap(),
                                  Image.FromFile(dialog.FileName)),
                      scaled As New Bitmap(source, 16, 16)
                    Return scaled.ToByteArray()
                End Using
            End Using
        End Function

#Region "Shell icons"
        ''' <summary>
        ''' The icon the shell shows for files of this extension (for example ".pdf"); Nothing if
        ''' the shell has none.
        ''' </summary>
        Public Shared Function GetIconForExtension(extension As String, size As ShellIconSize) As Icon
            Dim info As New SHFILEINFO()
            Dim flags = SHGFI_ICON Or SHGFI_USEFILEATTRIBUTES Or CUInt(size)
            SHGetFileInfo("file" & extension, FILE_ATTRIBUTE_NORMAL, info, CUInt(Marshal.SizeOf(info)), flags)
            If info.hIcon = IntPtr.Zero Then Return Nothing
            Dim result = DirectCast(Icon.FromHandle(info.hIcon).Clone(), Icon)
            DestroyIcon(info.hIcon)
            Return result
        End Function

        ''' <summary>
        ''' The shell icon of each extension among the files, keyed by extension in upper case;
        ''' each extension is asked for once.
        ''' </summary>
        Public Shared Function GetIconForExtensions(files As IEnumerable(Of FileInfo), size As ShellIconSize) As Dictionary(Of String, Icon)
            Return files.Select(Function(file) file.Extension.ToUpperInvariant()).Distinct().
                ToDictionary(Function(extension) extension, Function(extension) GetIconForExtension(extension, size))
        End Function

        Private Const SHGFI_ICON As UInteger = &H100
        Private Const SHGFI_USEFILEATTRIBUTES As UInteger = &H10
        Private Const FILE_ATTRIBUTE_NORMAL As UInteger = &H80

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Structure SHFILEINFO
            Public hIcon As IntPtr
            Public iIcon As Integer
            Public dwAttributes As UInteger
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Public szDisplayName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
            Public szTypeName As String
        End Structure

        <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function SHGetFileInfo(pszPath As String, dwFileAttributes As UInteger, ByRef psfi As SHFILEINFO, cbFileInfo As UInteger, uFlags As UInteger) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Private Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
        End Function
#End Region

    End Class
End Namespace
