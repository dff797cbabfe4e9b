' Abstract base for naming scheme items that passes the item name to the configuration base and
' stores the display name.
Imports Zalnomex.Common.Models

Namespace Models
Public MustInherit Class NamingSchemeItemBase
	Inherits ConfigurationBase

	Public Sub New(name As String, displayName As String)
		MyBase.New(name)

		Me.DisplayName = displayName

	End Sub

	Public Function Clone()

		Dim item As Object = Me
		item.DisplayName = DisplayName
		Return item.Clone

	End Function

End Class
End Namespace
