' Abstract configuration entry for a menu command with a multi-select flag and an icon stored as
' bytes.
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Utils

Namespace Models
Public MustInherit Class MenuItem
	Inherits ConfigurationBase

	Public Sub New()

	End Sub

	Public Sub New(name As String)
		MyBase.New(name)

	End Sub

	Public Sub New(name As String, displayName As String)
		Me.New(name)
		Me.DisplayName = displayName

	End Sub

	Public Property MultiSelect As Boolean = True

	Public Property Icon As Byte()
		Get

			' With no icon set, a default is built and cached. Assigning Nothing brings the
			' default back on the next read.
			If _icon Is Nothing Then
				_icon = Icons.Fenlatra_C_16x16.ToByteArray()

			End If
			Return _icon
		End Get
		Set(value As Byte())
			_icon = value
			NotifyPropertyChanged
		End Set
	End Property
	Private Property _icon As Byte()

End Class
End Namespace
