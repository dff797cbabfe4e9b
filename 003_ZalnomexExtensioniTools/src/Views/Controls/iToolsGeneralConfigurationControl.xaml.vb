Imports System.Windows.Controls

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für iToolsGeneralConfigurationControl.xaml
	''' </summary>
	Public Class iToolsGeneralConfigurationControl
		Inherits UserControl

		Public Property ViewModel As Zalnomex.Extension.iTools.ViewModels.iToolsGeneralConfigurationControlViewModel


		''' <summary>
		''' InitializeComponent runs first, so ConditionListConfigurationControlAttachmentTab exists
		''' when the view model receives this control.
		''' </summary>
		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New Zalnomex.Extension.iTools.ViewModels.iToolsGeneralConfigurationControlViewModel(Me)
			DataContext = ViewModel
		End Sub

	End Class
End Namespace
