' Stand-in for the PDM system's client SDK: local paths, icon sizes and images of the framework's currency.
Imports System.Drawing

Namespace Autodesk.DataManagement.Client.Framework.Currency

	''' <summary>The size of an icon asked for; the value is the edge in pixels.</summary>
	Public Enum ShellIconSize
		Small = 16
		SmallIcons = 16
		Shell_Icon_Size_16x16 = 16
		Thumbnail = 96
	End Enum

	''' <summary>An absolute path of a local file.</summary>
	Public Class FilePathAbsolute

		Public Sub New(fullPath As String)
			If String.IsNullOrWhiteSpace(fullPath) Then Throw New ArgumentException("A file path is needed", NameOf(fullPath))
			Me.FullPath = IO.Path.GetFullPath(fullPath)
		End Sub

		Public ReadOnly Property FullPath As String

		Public Overrides Function ToString() As String
			Return FullPath
		End Function

	End Class

	''' <summary>An absolute path of a local folder.</summary>
	Public Class FolderPathAbsolute

		Public Sub New(fullPath As String)
			If String.IsNullOrWhiteSpace(fullPath) Then Throw New ArgumentException("A folder path is needed", NameOf(fullPath))
			Dim full = IO.Path.GetFullPath(fullPath)
			Dim root = IO.Path.GetPathRoot(full)
			Me.FullPath = If(full.Length > root.Length, full.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar), full)
		End Sub

		Public ReadOnly Property FullPath As String

		Public Overrides Function ToString() As String
			Return FullPath
		End Function

	End Class

	''' <summary>An image the framework hands out (icons, glyphs): drawn when asked for.</summary>
	Public Class ImageInfo

		Private ReadOnly _draw As Func(Of Image)

		Friend Sub New(draw As Func(Of Image))
			_draw = draw
		End Sub

		Public Function GetImage() As Image
			Return _draw()
		End Function

		''' <summary>A square of the size filled with the colour, edged in a darker shade.</summary>
		Friend Shared Function Swatch(size As Integer, fill As Color) As Image
			Dim bitmap As New Bitmap(size, size)
			Using graphics = Drawing.Graphics.FromImage(bitmap)
				Using brush As New SolidBrush(fill), pen As New Pen(Color.FromArgb(fill.R \ 2, fill.G \ 2, fill.B \ 2))
					graphics.FillRectangle(brush, 0, 0, size, size)
					graphics.DrawRectangle(pen, 0, 0, size - 1, size - 1)
				End Using
			End Using
			Return bitmap
		End Function

		''' <summary>A colour that stays the same for the same text.</summary>
		Friend Shared Function ColorOf(text As String) As Color
			Dim hash = 17
			For Each c In If(text, "").ToUpperInvariant()
				hash = (hash * 31 + AscW(c)) And &HFFFFFF
			Next
			Return Color.FromArgb(255, 64 + (hash >> 16 And &H7F), 64 + (hash >> 8 And &H7F), 64 + (hash And &H7F))
		End Function

	End Class

End Namespace
