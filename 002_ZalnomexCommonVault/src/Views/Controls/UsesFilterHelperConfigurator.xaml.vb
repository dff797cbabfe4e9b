Namespace Views.Controls

	''' <summary>
	''' One entry of a list of uses filter helpers: shows the item it gets as data context.
	''' </summary>
	Partial Public Class UsesFilterHelperConfigurator

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class

End Namespace
