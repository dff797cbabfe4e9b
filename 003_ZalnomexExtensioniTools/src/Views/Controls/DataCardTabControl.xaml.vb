Imports Zalnomex.Extension.iTools.ViewModels

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardTabControl.xaml
	''' </summary>
	Public Class DataCardTabControl

		Public Property ViewModel As DataCardTabControlViewModel

		''' <summary>
		''' The XAML elements exist before the view model receives this control.
		''' </summary>
		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New DataCardTabControlViewModel(Me)
			DataContext = ViewModel

		End Sub
	End Class
End Namespace
