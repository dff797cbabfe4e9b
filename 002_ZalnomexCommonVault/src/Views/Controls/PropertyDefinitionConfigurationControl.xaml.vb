Namespace Views.Controls

	''' <summary>
	''' Lists property definitions and edits the list values of the selected one. It has no view
	''' model of its own: it binds to the data context its host gives it.
	''' </summary>
	Partial Public Class PropertyDefinitionConfigurationControl

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class

End Namespace
