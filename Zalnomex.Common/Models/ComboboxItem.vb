Namespace Models
	''' <summary>
	''' An entry of a combo box: the value it stands for, the id it is found by, and the text it
	''' shows (the id when no text is given).
	''' </summary>
	Public Class ComboboxItem

		Public Property Value As Object

		Public Property Id As String

		Public Property DisplayName As String

		Public Sub New(value As Object, id As String, displayName As String)
			Me.Value = value
			Me.Id = id
			Me.DisplayName = displayName
		End Sub

		Public Overrides Function ToString() As String
			Return If(DisplayName, Id)
		End Function

	End Class
End Namespace
