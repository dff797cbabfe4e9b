Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
	''' <summary>
	''' Lets the user pick the kind of attachment collector to add; the choice is in
	''' ViewModel.SelectedAttachmentCollector when ViewModel.DialogResult is OK.
	''' </summary>
	Public Class AttachmentCollectorAddWindow

		Public Property ViewModel As AttachmentCollectorAddWindowViewModel

		Public Sub New()
			InitializeComponent()

			ViewModel = New AttachmentCollectorAddWindowViewModel(Me)
			DataContext = ViewModel
		End Sub

	End Class
End Namespace
