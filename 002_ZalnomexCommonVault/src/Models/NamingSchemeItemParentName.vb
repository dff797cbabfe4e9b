' Naming scheme item for the parent's name. Clone makes a new item carrying over only the display
' name.
Namespace Models
Public Class NamingSchemeItemParentName
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemParentName", "Parent name")

	End Sub

	Public Function Clone() As NamingSchemeItemParentName

		Return New NamingSchemeItemParentName With {.DisplayName = DisplayName}

	End Function

End Class
End Namespace
