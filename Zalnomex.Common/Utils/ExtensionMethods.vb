Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Imaging

Namespace Utils
    Public Module ExtensionMethods

#Region "Collections"
        ''' <summary>
        ''' True for Nothing and for a sequence without elements.
        ''' </summary>
        <Extension()>
        Public Function IsNullOrEmpty(Of T)(source As IEnumerable(Of T)) As Boolean
            Return source Is Nothing OrElse Not source.Any()
        End Function

        ''' <summary>
        ''' An array holding only this value, for calls that take arrays.
        ''' </summary>
        <Extension()>
        Public Function ToSingleArray(Of T)(value As T) As T()
            Return {value}
        End Function

        ''' <summary>
        ''' A new list with the same elements; the elements themselves are not copied.
        ''' </summary>
        <Extension()>
        Public Function ShallowCopy(Of T)(source As List(Of T)) As List(Of T)
            Return New List(Of T)(source)
        End Function

        ''' <summary>
        ''' The elements with distinct keys; of several with the same key the first is kept.
        ''' </summary>
        <Extension()>
        Public Iterator Function DistinctBy(Of T, TKey)(source As IEnumerable(Of T), keySelector As Func(Of T, TKey)) As IEnumerable(Of T)
            Dim seenKeys As New HashSet(Of TKey)
            For Each element In source
                If seenKeys.Add(keySelector(element)) Then Yield element
            Next
        End Function
#End Region

#Region "Strings"
        ''' <summary>
        ''' Whether the text holds the value, compared as the comparison type says.
        ''' </summary>
        <Extension()>
        Public Function Contains(source As String, value As String, comparisonType As StringComparison) As Boolean
            Return source.IndexOf(value, comparisonType) >= 0
        End Function
#End Region

#Region "Images"
        ''' <summary>
        ''' The image as PNG bytes, the form icons are stored in configurations.
        ''' </summary>
        <Extension()>
        Public Function ToByteArray(image As Image) As Byte()
            Using stream As New MemoryStream()
                image.Save(stream, ImageFormat.Png)
                Return stream.ToArray()
            End Using
        End Function

        <Extension()>
        Public Function ToBitmapByteArray(icon As Icon) As Byte()
            Using bitmap = icon.ToBitmap()
                Return bitmap.ToByteArray()
            End Using
        End Function

        ''' <summary>
        ''' Stored image bytes drawn at the given size. Nothing or no bytes give Nothing.
        ''' </summary>
        <Extension()>
        Public Function ToImage(bytes As Byte(), width As Integer, height As Integer) As Image
            If bytes.IsNullOrEmpty() Then Return Nothing
            Using stream As New MemoryStream(bytes), source = Image.FromStream(stream)
                Return New Bitmap(source, width, height)
            End Using
        End Function

        ''' <summary>
        ''' The bitmap as a frozen WPF image, usable from any thread.
        ''' </summary>
        <Extension()>
        Public Function ToBitmapImage(bitmap As Bitmap) As BitmapImage
            Dim result As New BitmapImage()
            Using stream As New MemoryStream(bitmap.ToByteArray())
                result.BeginInit()
                result.CacheOption = BitmapCacheOption.OnLoad
                result.StreamSource = stream
                result.EndInit()
            End Using
            result.Freeze()
            Return result
        End Function
#End Region

    End Module
End Namespace
