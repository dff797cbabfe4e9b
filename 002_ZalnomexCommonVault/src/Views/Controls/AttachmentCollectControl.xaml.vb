Namespace Views.Controls
	''' <summary>
	''' The content of <see cref="Windows.AttachmentWindow"/>, which exposes it as AttachmentsControl.
	''' </summary>
	Public Class AttachmentCollectControl

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class
End Namespace
