Imports System.Windows.Controls

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardPropertyVaultImageConfigurationControl.xaml
	''' </summary>
	Public Class DataCardPropertyVaultImageConfigurationControl
		Inherits UserControl

		''' <summary>
		''' Not kept in sync with DataContext, so assigning another view model later leaves the
		''' bindings on the old one.
		''' </summary>
		Public Property ViewModel As Zalnomex.Extension.iTools.ViewModels.DataCardPropertyVaultImageConfigurationControlViewModel

		Public Sub New()
			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New Zalnomex.Extension.iTools.ViewModels.DataCardPropertyVaultImageConfigurationControlViewModel()
			DataContext = ViewModel
		End Sub

		Public Sub New(ByVal model As Zalnomex.Extension.iTools.Models.DataCardPropertyVaultImage)
			' Runs the parameterless constructor first, so ViewModel exists before Configuration
			' is assigned.
			Me.New()

			ViewModel.Configuration = model
		End Sub

	End Class
End Namespace
