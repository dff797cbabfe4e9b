Namespace Views.Controls
	''' <summary>
	''' Edits the value of one job parameter, which it gets as DataContext from the item template of
	''' <see cref="JobParameterControl"/>.
	''' </summary>
	Public Class JobParameterConfigurationControl

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class
End Namespace
