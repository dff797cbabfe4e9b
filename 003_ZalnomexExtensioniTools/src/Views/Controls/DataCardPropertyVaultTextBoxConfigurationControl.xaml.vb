Imports System.Windows.Controls

Namespace Views.Controls
	''' <summary>
	''' Interaktionslogik für DataCardPropertyVaultTextBoxConfigurationControl.xaml
	''' </summary>
	Public Class DataCardPropertyVaultTextBoxConfigurationControl
		Inherits UserControl

		''' <summary>
		''' Replacing this after construction does not update DataContext.
		''' </summary>
		Public Property ViewModel As Zalnomex.Extension.iTools.ViewModels.DataCardPropertyVaultTextBoxConfigurationControlViewModel

		Public Sub New()
			' Dieser Aufruf ist erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			ViewModel = New Zalnomex.Extension.iTools.ViewModels.DataCardPropertyVaultTextBoxConfigurationControlViewModel()
			DataContext = ViewModel
		End Sub


		Public Sub New(ByVal model As Zalnomex.Extension.iTools.Models.DataCardPropertyVaultTextBox)
			' Must stay first; without it ViewModel is Nothing and the assignment below throws a
			' NullReferenceException.
			Me.New()

			ViewModel.Configuration = model
		End Sub
	End Class
End Namespace
