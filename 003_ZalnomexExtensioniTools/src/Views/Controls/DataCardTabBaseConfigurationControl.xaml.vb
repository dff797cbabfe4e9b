Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.ViewModels
Imports System.Windows.Controls

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardTabBaseConfigurationControl.xaml
	''' </summary>
	Public Class DataCardTabBaseConfigurationControl
		Inherits UserControl

		Public Property ViewModel As DataCardTabBaseConfigurationControlViewModel

		''' <summary>
		''' InitializeComponent runs first, so ConditionListConfigurationControl already exists when
		''' the view model receives this control.
		''' </summary>
		Public Sub New()

			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New DataCardTabBaseConfigurationControlViewModel(Me)
			DataContext = ViewModel
		End Sub


		Public Sub New(ByVal model As DataCardTabBase)
			' Sets up ViewModel before Configuration is assigned.
			Me.New()

			ViewModel.Configuration = model
		End Sub
	End Class
End Namespace
