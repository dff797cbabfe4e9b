' Naming scheme item that contributes fixed text. Clone copies the text and the display name into
' a new item.
Namespace Models
Public Class NamingSchemeItemStatic
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemStatic", "Static")

	End Sub

	Public Property StaticText As String
		Get

			Return _StaticText
		End Get
		Set(value As String)
			' The ordinal comparison is case-sensitive, so "abc" to "ABC" notifies while Nothing
			' to Nothing returns early.
			If String.Equals(_StaticText, Value, StringComparison.Ordinal) Then Return
			_StaticText = Value
			NotifyPropertyChanged

		End Set
	End Property
	Private _StaticText As String

	Public Function Clone() As NamingSchemeItemStatic

		Return New NamingSchemeItemStatic With {.StaticText = StaticText, .DisplayName = DisplayName}

	End Function

End Class
End Namespace
