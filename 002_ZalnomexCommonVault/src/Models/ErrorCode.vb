Namespace Models
	''' <summary>
	''' One line of the error code file: code, name and description, separated by tabs. Missing
	''' fields stay empty.
	''' </summary>
	Public Class ErrorCode

		Public Property Code As String = String.Empty

		Public Property Name As String = String.Empty

		Public Property Description As String = String.Empty

		Public Sub New(line As String)
			Dim fields = If(line, String.Empty).Split({ControlChars.Tab}, 3)
			Code = fields(0).Trim()
			If fields.Length > 1 Then Name = fields(1).Trim()
			If fields.Length > 2 Then Description = fields(2).Trim()
		End Sub

	End Class
End Namespace
