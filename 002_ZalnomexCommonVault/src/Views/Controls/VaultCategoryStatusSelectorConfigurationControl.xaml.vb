Imports System.Collections
Imports System.Windows

Namespace Views.Controls

	''' <summary>
	''' Shows the category and status entries of a configuration. ConfigurationModels is a
	''' dependency property so a host can bind its list to it.
	''' </summary>
	Partial Public Class VaultCategoryStatusSelectorConfigurationControl

		Public Shared ReadOnly ConfigurationModelsProperty As DependencyProperty =
			DependencyProperty.Register(NameOf(ConfigurationModels), GetType(IList), GetType(VaultCategoryStatusSelectorConfigurationControl),
										New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

		Public Property ConfigurationModels As IList
			Get
				Return CType(GetValue(ConfigurationModelsProperty), IList)
			End Get
			Set(value As IList)
				SetValue(ConfigurationModelsProperty, value)
			End Set
		End Property

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class

End Namespace
