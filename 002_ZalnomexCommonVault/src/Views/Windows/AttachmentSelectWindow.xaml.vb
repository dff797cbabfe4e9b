Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
	''' <summary>
	''' Lets the user pick one entity in a vault browser; the pick is in
	''' ViewModel.SelectedEntity when ViewModel.DialogResult is OK.
	''' </summary>
	Public Class AttachmentSelectWindow

		Public Property ViewModel As AttachmentSelectWindowViewModel

		Public Sub New()
			InitializeComponent()

			ViewModel = New AttachmentSelectWindowViewModel(Me)
			DataContext = ViewModel
		End Sub

	End Class
End Namespace
