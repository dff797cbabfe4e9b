Imports Zalnomex.Common.Vault.Enums

Namespace Models
	''' <summary>
	''' A local path and how another path is matched against it: starts with it, or contains it.
	''' </summary>
	Public Class FilePath

		Public Property FullPath As String

		Public Property FilePathValidator As FilePathValidator

	End Class
End Namespace
