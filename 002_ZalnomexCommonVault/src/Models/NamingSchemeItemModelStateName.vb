' Naming scheme item for the model state name. Its Clone keeps only the display name, as there are
' no other settings.
Namespace Models
Public Class NamingSchemeItemModelStateName
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemModelStateName", "Model state name")

	End Sub

	Public Function Clone() As NamingSchemeItemModelStateName

		Return New NamingSchemeItemModelStateName With {.DisplayName = DisplayName}

	End Function

End Class
End Namespace
