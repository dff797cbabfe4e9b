Namespace Models
	''' <summary>
	''' A named value, e.g. one row of a property list.
	''' </summary>
	Public Class KeyValuePair

		Public Property Name As String

		Public Property Value As Object

	End Class
End Namespace
