Imports Zalnomex.Extension.iTools.ViewModels
Imports Zalnomex.Extension.iTools.Models
Imports System.Windows.Controls

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardTabControlTabConfigurationControl.xaml
	''' </summary>
	Public Class DataCardTabControlTabConfigurationControl 
		Inherits UserControl

		Public Property ViewModel As DataCardTabControlTabConfigurationControlViewModel

		''' <summary>
		''' The XAML elements exist before the view model receives this control.
		''' </summary>
		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New DataCardTabControlTabConfigurationControlViewModel(Me)
			DataContext = ViewModel
		End Sub


		Public Sub New(ByVal model As DataCardTabControlTab)
			' Must come first so ViewModel is not Nothing when Configuration is set.
			Me.New()

			ViewModel.Configuration = model
		End Sub
	End Class
End Namespace
