Imports PropertyChanged

Namespace Models
	''' <summary>
	''' A file extension in a list of extensions (for example "pdf"), and whether it is in use.
	''' </summary>
	<AddINotifyPropertyChangedInterface>
	Public Class Extension

		Public Property Value As String

		Public Property IsChecked As Boolean

		Public Sub New()
		End Sub

		Public Sub New(value As String)
			Me.Value = value
		End Sub

	End Class
End Namespace
