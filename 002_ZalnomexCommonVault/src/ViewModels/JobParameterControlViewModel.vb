Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Shows the parameters of the selected job for editing.
	''' </summary>
	Public Class JobParameterControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The view that owns this model, passed in at construction and kept so code here can reach
		''' the control's parts.
		''' </summary>
		Public Property MainControl As JobParameterControl

		''' <summary>
		''' The job whose parameters are shown; a plain auto-property, so assigning it raises no
		''' PropertyChanged notice.
		''' </summary>
		Public Property SelectedJob As JobBase

		Public Sub New(mainControl As JobParameterControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
