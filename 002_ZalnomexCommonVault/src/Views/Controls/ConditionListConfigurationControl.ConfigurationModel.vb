Imports System.Collections.ObjectModel
Imports System.Windows
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
	''' <summary>
	''' Lets XAML bind a single condition list to the control (ConfigurationModel="{Binding ...}"):
	''' the control then edits that one list.
	''' </summary>
	Partial Public Class ConditionListConfigurationControl

		Public Shared ReadOnly ConfigurationModelProperty As DependencyProperty =
			DependencyProperty.Register(NameOf(ConfigurationModel), GetType(ConditionList), GetType(ConditionListConfigurationControl),
				New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf ConfigurationModelChanged))

		Public Property ConfigurationModel As ConditionList
			Get
				Return DirectCast(GetValue(ConfigurationModelProperty), ConditionList)
			End Get
			Set(value As ConditionList)
				SetValue(ConfigurationModelProperty, value)
			End Set
		End Property

		Private Shared Sub ConfigurationModelChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
			Dim control = DirectCast(d, ConditionListConfigurationControl)
			Dim model = DirectCast(e.NewValue, ConditionList)
			' A single bound list is edited in place; no further lists can be added next to it.
			control.ViewModel.AddConditionListEnabled = False
			control.ViewModel.ConditionLists = If(model Is Nothing, New ObservableCollection(Of ConditionList), New ObservableCollection(Of ConditionList) From {model})
		End Sub

	End Class
End Namespace
