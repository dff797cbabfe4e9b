Namespace Views.Controls

	''' <summary>
	''' Shows a title over the list of values its data context holds in Values.
	''' </summary>
	Partial Public Class ValueListControl

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property Title As String
			Get
				Return CStr(TitleLabel.Content)
			End Get
			Set(value As String)
				TitleLabel.Content = value
			End Set
		End Property

	End Class

End Namespace
