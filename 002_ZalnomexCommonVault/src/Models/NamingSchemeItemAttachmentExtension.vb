' Naming scheme item for the attachment's extension. It carries no settings besides its display
' name, which Clone copies.
Namespace Models
Public Class NamingSchemeItemAttachmentExtension
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemAttachmentExtension", "Attachment extension")

	End Sub

	Public Function Clone() As NamingSchemeItemAttachmentExtension

		Return New NamingSchemeItemAttachmentExtension With {.DisplayName = DisplayName}

	End Function

End Class
End Namespace
