Namespace Utils
	''' <summary>
	''' Compares file paths the way the file system and the vault treat them: case and the kind of
	''' separator do not matter.
	''' </summary>
	Public NotInheritable Class FilePathComparer

		''' <summary>
		''' True when both paths name the same file, e.g. $/Designs/A.pdf and $\designs\a.PDF.
		''' </summary>
		Public Shared Function Compare(path1 As String, path2 As String) As Boolean
			Return String.Equals(Normalize(path1), Normalize(path2), StringComparison.OrdinalIgnoreCase)
		End Function

		Private Shared Function Normalize(path As String) As String
			Return path?.Replace("\", "/").TrimEnd("/"c)
		End Function

	End Class
End Namespace
