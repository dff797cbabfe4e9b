' Naming scheme item for the parent's extension. Clone creates a fresh item and copies the display
' name.
Namespace Models
Public Class NamingSchemeItemParentExtension
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemParentExtension", "Parent extension")

	End Sub

	Public Function Clone() As NamingSchemeItemParentExtension

		Return New NamingSchemeItemParentExtension With {.DisplayName = DisplayName}

	End Function

End Class
End Namespace
