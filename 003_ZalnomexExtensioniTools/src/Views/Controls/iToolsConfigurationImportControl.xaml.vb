Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für iToolsConfigurationImportControl.xaml
	''' </summary>
	Public Class iToolsConfigurationImportControl

		Public Property ViewModel As ViewModels.iToolsConfigurationImportControlViewModel

		''' <summary>
		''' The view model receives this control only after InitializeComponent has built its
		''' elements.
		''' </summary>
		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New Zalnomex.Extension.iTools.ViewModels.iToolsConfigurationImportControlViewModel(Me)
			DataContext = ViewModel
		End Sub
	End Class
End Namespace
