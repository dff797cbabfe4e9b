Namespace Models
	''' <summary>
	''' A worksheet of a workbook, by name, to export.
	''' </summary>
	Public Class ExcelSheet

		Public Property Name As String

		Public Sub New(name As String)
			Me.Name = name
		End Sub

	End Class
End Namespace
