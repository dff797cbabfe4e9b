Namespace Models
''' <summary>
''' Naming scheme item for the attachment's name. Clone returns a new item that keeps only the
''' display name.
''' </summary>
Public Class NamingSchemeItemAttachmentName
	Inherits NamingSchemeItemBase

	Public Sub New()
		MyBase.New("NamingSchemeItemAttachmentName", "Attachment name")

	End Sub

	Public Function Clone() As NamingSchemeItemAttachmentName

		Return New NamingSchemeItemAttachmentName With {.DisplayName = DisplayName}

	End Function

End Class
End Namespace
