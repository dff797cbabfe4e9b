Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
	''' <summary>
	''' Hosts <see cref="Controls.ComputerGroupConfigurationControl"/>, which the XAML exposes
	''' publicly.
	''' </summary>
	Public Class ComputerGroupConfigurationWindow

		Public Property ViewModel As ComputerGroupConfigurationWindowViewModel

		Public Sub New()
			InitializeComponent()

			ViewModel = New ComputerGroupConfigurationWindowViewModel(Me)
			DataContext = ViewModel
		End Sub

	End Class
End Namespace
