Imports Zalnomex.Extension.iTools.ViewModels

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardTabConfigurationControl.xaml
	''' </summary>
	Public Class DataCardTabConfigurationControl


		Public Property ViewModel As DataCardTabConfigurationControlViewModel

		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New DataCardTabConfigurationControlViewModel
			' Bindings resolve against this instance; a later replacement of ViewModel does not
			' reach them.
			DataContext = ViewModel
		End Sub


	End Class
End Namespace
