Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the property rules every pre-processor has; they go to the copy and set property
	''' controls.
	''' </summary>
	Public Class JobProcessorPreProcessorBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobProcessorPreProcessorBaseConfigurationControl

		''' <summary>
		''' Backing field, so the setter can forward the property rules to the child controls.
		''' </summary>
		Private _configuration As JobProcessorPreProcessorBase
		Public Property Configuration As JobProcessorPreProcessorBase
			Get
				Return _configuration
			End Get
			Set(value As JobProcessorPreProcessorBase)
				_configuration = value
				' Nothing is stored, but the child controls keep showing the rules of the previous
				' configuration.
				If value Is Nothing Then Return
				' Passes the configuration's copy and set property rules to the two child view
				' models. MainControl and both of its child controls must exist before the first
				' non-null assignment.
				MainControl.CopyPropertiesControl.ViewModel.CopyProperties = value.CopyProperties
				MainControl.SetPropertiesControl.ViewModel.SetProperties = value.SetProperties
			End Set
		End Property

		''' <summary>
		''' Keeps the owning control; the Configuration setter relies on it.
		''' </summary>
		Public Sub New(mainControl As JobProcessorPreProcessorBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
